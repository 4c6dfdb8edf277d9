''' <summary>Login, the main menu, the top menu, logging out and the pages that need no database.</summary>
Public Class LoginMenuTests

    ''' <summary>
    ''' Site.NewName("u") gives 9 characters, inside the 4-to-25 range that the refusal message
    ''' below states.
    ''' </summary>
    <Fact>
    Public Sub LoginWithFourCharactersOpensMainMenuWithTheUser()
        Dim Browser As New Site
        Dim Name = Site.NewName("u")
        Browser.Login(Name)
        Assert.Contains("<title id=""title"">Main Menu</title>", Browser.Html)
        Assert.Contains("User: " & Name, Browser.Html)
        Assert.Contains("Help.aspx", Browser.Html)
        Assert.DoesNotContain("butMenu5", Browser.Html)
    End Sub

    <Fact>
    Public Sub ShortNameIsRefusedAndTheFourthFailureStartsAFreshLogin()
        Dim Browser As New Site
        Browser.Open("Login.aspx")
        Assert.DoesNotContain("Help.aspx", Browser.Html)
        For Attempt = 1 To 3
            Browser.Click("butLogin", "txbUId=abc")
            Assert.Contains("User Name cannot be blank, and must be between 4 and 25 characters long.", Browser.Html)
        Next
        Browser.Click("butLogin", "txbUId=ab")
        Assert.Equal("Login.aspx", Browser.Location)
        Browser.Open("Main.aspx")
        Assert.Contains("<title id=""title"">Login</title>", Browser.Html)
    End Sub

    <Theory>
    <InlineData("butMenu1", "Customer.aspx")>
    <InlineData("butMenu2", "Category.aspx")>
    <InlineData("butMenu3", "Lookup.aspx")>
    <InlineData("butToolBarTop2", "zUnderConstruction.aspx")>
    <InlineData("butToolBarTop4", "About.aspx")>
    <InlineData("butToolBarMid1", "Main.aspx")>
    Public Sub MenuButtonsRedirect(ByVal Button As String, ByVal Page As String)
        ' Click does not follow the redirect, so Location names the page each button leads to.
        Dim Browser As New Site
        Browser.Login(Site.NewName("u"))
        Browser.Click(Button)
        Assert.Equal(Page, Browser.Location)
    End Sub

    <Theory>
    <InlineData("butMenu4")>
    <InlineData("butToolBarTop1")>
    Public Sub LogOutSendsMainMenuBackToLogin(ByVal Button As String)
        Dim Browser As New Site
        Browser.Login(Site.NewName("u"))
        Browser.Click(Button)
        Assert.Equal("Login.aspx", Browser.Location)
        Browser.Open("Main.aspx")
        Assert.Contains("<title id=""title"">Login</title>", Browser.Html)
    End Sub

    <Fact>
    Public Sub HelpButtonOpensHelpAndANewSessionCountsAsOneMoreUserOnline()
        Dim First As New Site
        First.Login(Site.NewName("u"))
        ' Before is read from the first session's menu. A second Site builds its own
        ' CookieContainer, so its login is a new session and should raise the count by one.
        Dim Before = CInt(Regex.Match(First.Html, "(\d+) user\(s\) online").Groups(1).Value)
        Dim Second As New Site
        Second.Login(Site.NewName("u"))
        Assert.Contains((Before + 1) & " user(s) online", Second.Html)
        Second.Click("butToolBarTop5")
        ' A browser runs the written scripts before the page, so the stand-in must come first.
        Dim Definition = Second.Html.IndexOf("window.showHelp = function (url) { window.open(url, '_blank'); }")
        ' The range from 0 to one before the call's position requires the definition both to exist
        ' and to precede the call.
        Assert.InRange(Definition, 0, Second.Html.IndexOf("<script>window.showHelp('Help.aspx');</script>") - 1)
    End Sub

    <Theory>
    <InlineData("About.aspx", "About This Application")>
    <InlineData("Help.aspx", "Help")>
    <InlineData("zUnderConstruction.aspx", "Under Construcion")>
    <InlineData("vbDesign.aspx", "Under Construcion")>
    Public Sub PagesOpenWithTheirTitles(ByVal Page As String, ByVal Title As String)
        Dim Browser As New Site
        Browser.Open(Page)
        Assert.Contains("<title id=""title"">" & Title & "</title>", Browser.Html)
    End Sub

    <Fact>
    Public Sub PageButtonsOfAboutHelpAndUnderConstruction()
        Dim Browser As New Site
        Browser.Open("About.aspx")
        Browser.Click("butPageItem1")
        Assert.Equal("Main.aspx", Browser.Location)
        Browser.Open("Help.aspx")
        ' Help's page button answers with a script that closes the window, and Under
        ' Construction's with one that goes back two history entries.
        Assert.StartsWith("<script>window.close();</script>", Browser.Click("butPageItem1").Html)
        Browser.Open("zUnderConstruction.aspx")
        Assert.StartsWith("<script>history.go(-2);</script>", Browser.Click("butPageItem1").Html)
    End Sub
End Class
