''' <summary>Lookup.aspx: add through the footer, edit, cancel, delete, sort and the pending-edit lock.</summary>
Public Class LookupTests
    ''' <summary>
    ''' Refusal text shown while a row edit is pending.
    ''' </summary>
    Const Locked As String = "Please save or cancel the update before continuing!!!"

    ''' <summary>A new user on Lookup.aspx, reached through main menu 103.</summary>
    Private Shared Function OnLookup() As Site
        ' butMenu3 redirects, so the Location is opened to land on Lookup.aspx.
        Dim Browser As New Site
        Browser.Login(Site.NewName("u"))
        Browser.Click("butMenu3")
        Browser.Open(Browser.Location)
        Return Browser
    End Function

    Private Shared Sub Add(ByVal Browser As Site, ByVal Descrip As String)
        Browser.Click("butAdd")
        Browser.Click("butAddSave", "add_LookupDescrip=" & Descrip)
    End Sub

    ''' <summary>Each description is listed, in the order given.</summary>
    Private Shared Sub InOrder(ByVal Browser As Site, ByVal ParamArray Descrips() As String)
        ' Searching for ">text<" finds the text as a whole element content, and -1 means it is
        ' absent. Places equals its sorted copy only when the page order matches the order given.
        Dim Places = Descrips.Select(Function(d) Browser.Html.IndexOf(">" & d & "<")).ToArray()
        Assert.DoesNotContain(-1, Places)
        Assert.Equal(Places.OrderBy(Function(p) p), Places)
    End Sub

    <Fact>
    Public Sub AddEditCancelUpdateAndDeleteStayAfterAReload()
        Dim Browser = OnLookup()
        Assert.Contains("<title id=""title"">View / Edit Lookup Data</title>", Browser.Html)
        Dim Name = Site.NewName("L")
        Add(Browser, Name)
        Browser.Open("Lookup.aspx")
        InOrder(Browser, Name)
        ' The ">" and "<" around Name keep Row from picking a longer text that starts with it,
        ' such as Name & "x" later.
        Browser.Click(Browser.NameInRow(">" & Name & "<", "butEdit"))
        Browser.Click("butCancel", "edit_LookupDescrip=" & Name & "x")
        InOrder(Browser, Name)
        Browser.Click(Browser.NameInRow(">" & Name & "<", "butEdit"))
        Browser.Click("butUpdate", "edit_LookupDescrip=" & Name & "x")
        Browser.Open("Lookup.aspx")
        InOrder(Browser, Name & "x")
        Assert.DoesNotContain(">" & Name & "<", Browser.Html)
        Assert.Contains("function getconfirm()", Browser.Html)
        ' Site runs no scripts, so the confirm on the delete button is only checked here and the
        ' click below deletes without asking.
        Assert.Contains("onclick=""return getconfirm();""", Browser.Row(">" & Name & "x<"))
        Browser.Click(Browser.NameInRow(">" & Name & "x<", "butDelete"))
        Assert.DoesNotContain(Name, Browser.Html)
        Browser.Open("Lookup.aspx")
        Assert.DoesNotContain(Name, Browser.Html)
    End Sub

    <Fact>
    Public Sub SortByDescriptionOrdersTheRowsAndTheNextRebindKeepsIt()
        Dim Browser = OnLookup()
        Dim Prefix = Site.NewName("L")
        Add(Browser, Prefix & "b")
        Add(Browser, Prefix & "a")
        InOrder(Browser, Prefix & "b", Prefix & "a")
        Browser.PostBack(Browser.LinkTarget("Description"))
        InOrder(Browser, Prefix & "a", Prefix & "b")
        ' "0" sorts first only if the rebind after the add keeps the Description sort.
        Add(Browser, Prefix & "0")
        InOrder(Browser, Prefix & "0", Prefix & "a", Prefix & "b")
    End Sub

    <Fact>
    Public Sub WithAnEditOpenOtherCommandsAreRefusedAndChangeNothing()
        Dim Browser = OnLookup()
        Dim Prefix = Site.NewName("L")
        Add(Browser, Prefix & "b")
        Add(Browser, Prefix & "a")
        Browser.Click(Browser.NameInRow(">" & Prefix & "b<", "butEdit"))
        Dim Other = ">" & Prefix & "a<"
        ' Each try is a different command: editing or deleting the other row, sorting, adding, and
        ' the page button.
        Dim Tries As New List(Of Action) From {
            Sub() Browser.Click(Browser.NameInRow(Other, "butEdit")),
            Sub() Browser.Click(Browser.NameInRow(Other, "butDelete")),
            Sub() Browser.PostBack(Browser.LinkTarget("Description")),
            Sub() Browser.Click("butAdd"),
            Sub() Browser.Click("butPageItem1")}
        For Each TryIt In Tries
            TryIt()
            Assert.Contains(Locked, Browser.Html)
            ' The edit row must still hold the original text, and no add footer may have opened.
            Assert.Equal(Prefix & "b", Browser.Value("edit_LookupDescrip"))
            Assert.DoesNotContain("butAddSave", Browser.Html)
        Next
        Browser.Click("butCancel")
        InOrder(Browser, Prefix & "b", Prefix & "a")
    End Sub

    <Fact>
    Public Sub AddCancelHidesTheAddControlsWithoutSaving()
        Dim Browser = OnLookup()
        Dim Name = Site.NewName("L")
        Browser.Click("butAdd")
        ' The description is posted along with butAddCancel and must not be saved.
        Browser.Click("butAddCancel", "add_LookupDescrip=" & Name)
        Assert.DoesNotContain("add_LookupDescrip", Browser.Html)
        Assert.DoesNotContain("butAddSave", Browser.Html)
        ' After the cancel, butAdd is no longer locked.
        Assert.DoesNotContain(Locked, Browser.Click("butAdd").Html)
        Browser.Open("Lookup.aspx")
        Assert.DoesNotContain(Name, Browser.Html)
    End Sub
End Class
