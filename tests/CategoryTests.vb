''' <summary>Category.aspx: add with and without the default box, edit, cancel, delete, sort and
''' the lock while an edit or an add is open.</summary>
Public Class CategoryTests
    ''' <summary>
    ''' The test for the lock looks for this text after each command that the page must refuse while
    ''' an add or an edit is still open.
    ''' </summary>
    Const Locked As String = "Please save or cancel the update before continuing!!!"

    ''' <summary>A new user on Category.aspx, reached through main menu 102.</summary>
    Private Shared Function OnCategory() As Site
        Dim Browser As New Site
        Browser.Login(Site.NewName("u"))
        Browser.Click("butMenu2")
        ' Location is opened again, so the test starts from a plain load of the page that the menu
        ' click led to.
        Browser.Open(Browser.Location)
        Return Browser
    End Function

    Private Shared Sub Add(ByVal Browser As Site, ByVal Descrip As String, ByVal IsDefault As Boolean)
        Browser.Click("butAdd")
        ' A checked box posts "on"; an empty value stands for an unchecked box.
        Browser.Click("butAddSave", "add_CategoryDescrip=" & Descrip, "add_IsDefault=" & If(IsDefault, "on", ""))
    End Sub

    Private Shared Function IsDefault(ByVal Browser As Site, ByVal Descrip As String) As Boolean
        ' Wrapping the description in ">" and "<" keeps one description from matching a longer one
        ' that contains it. A row counts as default when its markup contains "checked".
        Return Browser.Row(">" & Descrip & "<").Contains("checked")
    End Function

    <Fact>
    Public Sub AddWithAndWithoutDefaultThenEditCancelUpdateAndDelete()
        Dim Browser = OnCategory()
        Assert.Contains("<title id=""title"">View / Edit Category Data</title>", Browser.Html)
        Dim Prefix = Site.NewName("C")
        Add(Browser, Prefix & "d", True)
        Add(Browser, Prefix & "n", False)
        ' The page is reloaded, so the checks read a fresh grid and not the response to the last
        ' add.
        Browser.Open("Category.aspx")
        Assert.True(IsDefault(Browser, Prefix & "d"))
        Assert.False(IsDefault(Browser, Prefix & "n"))
        Browser.Click(Browser.NameInRow(">" & Prefix & "d<", "butEdit"))
        Assert.Equal("on", Browser.Value("edit_IsDefault"))
        ' Cancel posts a changed description and a cleared box. The checks after it expect the row
        ' unchanged and still default.
        Browser.Click("butCancel", "edit_CategoryDescrip=" & Prefix & "x", "edit_IsDefault=")
        Assert.True(IsDefault(Browser, Prefix & "d"))
        Browser.Click(Browser.NameInRow(">" & Prefix & "d<", "butEdit"))
        ' This renames the d row to x and clears its box. The next edit makes n default, so after
        ' the reload x must not be default and n must be.
        Browser.Click("butUpdate", "edit_CategoryDescrip=" & Prefix & "x", "edit_IsDefault=")
        Browser.Click(Browser.NameInRow(">" & Prefix & "n<", "butEdit"))
        Browser.Click("butUpdate", "edit_IsDefault=on")
        Browser.Open("Category.aspx")
        Assert.False(IsDefault(Browser, Prefix & "x"))
        Assert.True(IsDefault(Browser, Prefix & "n"))
        Assert.DoesNotContain(">" & Prefix & "d<", Browser.Html)
        ' The delete asks for confirmation in the browser, but the test posts the delete directly,
        ' so only this markup check covers the confirmation.
        Assert.Contains("onclick=""return getconfirm();""", Browser.Row(">" & Prefix & "x<"))
        Browser.Click(Browser.NameInRow(">" & Prefix & "x<", "butDelete"))
        Browser.Open("Category.aspx")
        Assert.DoesNotContain(Prefix & "x", Browser.Html)
        Assert.Contains(">" & Prefix & "n<", Browser.Html)
    End Sub

    <Fact>
    Public Sub SortByDescriptionOrdersTheRows()
        Dim Browser = OnCategory()
        Dim Prefix = Site.NewName("C")
        Add(Browser, Prefix & "b", False)
        Add(Browser, Prefix & "a", False)
        ' Before any sort, the rows come in the order they were added, so b comes before a.
        Assert.True(Browser.Html.IndexOf(">" & Prefix & "b<") < Browser.Html.IndexOf(">" & Prefix & "a<"))
        ' Sorting is a postback on the Description header link, not a button click.
        Browser.PostBack(Browser.LinkTarget("Description"))
        Assert.True(Browser.Html.IndexOf(">" & Prefix & "a<") < Browser.Html.IndexOf(">" & Prefix & "b<"))
    End Sub

    <Fact>
    Public Sub WithAnAddOrAnEditOpenOtherCommandsAreRefusedAndChangeNothing()
        Dim Browser = OnCategory()
        Dim Prefix = Site.NewName("C")
        Add(Browser, Prefix & "b", False)
        Add(Browser, Prefix & "a", False)
        ' The add row is opened and left open, so every command in Tries must hit the lock.
        Browser.Click("butAdd")
        Dim Row = ">" & Prefix & "a<"
        Dim Tries As New List(Of Action) From {
            Sub() Browser.Click(Browser.NameInRow(Row, "butEdit")),
            Sub() Browser.Click(Browser.NameInRow(Row, "butDelete")),
            Sub() Browser.PostBack(Browser.LinkTarget("Description")),
            Sub() Browser.Click("butPageItem1")}
        For Each TryIt In Tries
            TryIt()
            ' Each refusal must keep the add row open and must not open an edit row beside it.
            Assert.Contains(Locked, Browser.Html)
            Assert.Contains("butAddSave", Browser.Html)
            Assert.DoesNotContain("edit_CategoryDescrip", Browser.Html)
        Next
        Browser.Click("butAddCancel")
        ' This is the reverse case: with an edit open, Add is refused and no add row appears.
        Browser.Click(Browser.NameInRow(Row, "butEdit"))
        Browser.Click("butAdd")
        Assert.Contains(Locked, Browser.Html)
        Assert.DoesNotContain("butAddSave", Browser.Html)
        Browser.Click("butCancel")
        ' After the cancel, b still comes before a, so none of the refused commands took effect,
        ' the sort included.
        Assert.True(Browser.Html.IndexOf(">" & Prefix & "b<") < Browser.Html.IndexOf(Row))
    End Sub
End Class
