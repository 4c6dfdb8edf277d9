''' <summary>The customer list (Customer.aspx) with each customer's contacts, and the customer report.</summary>
Public Class CustomerTests

    ''' <summary>Opens the customer list filtered to Category.</summary>
    Friend Shared Sub OpenList(ByVal Browser As Site, ByVal Category As String)
        ' Opens the list and posts the category filter as its AutoPostBack does. OptionValue maps
        ' the category text to its option value.
        Browser.Open("Customer.aspx")
        Browser.PostBack("ddlCategoryFilter", "ddlCategoryFilter=" & Browser.OptionValue("ddlCategoryFilter", Category))
    End Sub

    ''' <summary>The tag of the input named Name (its title may hold a "&gt;").</summary>
    Private Shared Function Tag(ByVal Browser As Site, ByVal Name As String) As String
        ' [^<]* stops at the next "<" rather than at ">", so a ">" inside the title attribute does
        ' not end the match early.
        Return Regex.Match(Browser.Html, "<input [^<]*name=""" & Name & """[^<]*").Value
    End Function

    Private Shared Function Title(ByVal Browser As Site, ByVal Name As String) As String
        ' The title is HTML-decoded, so markup such as "&gt;" compares as ">" in the asserts. A
        ' missing tag or title gives "".
        Return WebUtility.HtmlDecode(Regex.Match(Tag(Browser, Name), "title=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>
    ''' Gives First one contact, then expects the list to show First, that contact's row, then
    ''' Second, with First's name styled purple.
    ''' </summary>
    <Fact>
    Public Sub ListShowsEachCustomerWithItsContactsBeneathIt()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        Dim First = CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        Dim Second = CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        CustomerAddTests.OpenOnEdit(Browser, First)
        Dim Contact = Site.NewName("Con")
        Browser.Click("butAdd")
        Browser.Click("butAddSave", "add_ContactName=" & Contact, "add_Lookup=" & Browser.OptionValue("ddlLookupSelect", Lookup), "add_PhoneNo=555 9")
        OpenList(Browser, Category)
        ' The count of 2 shows Category holds just the customers added here, and the list starts
        ' unsorted.
        Assert.Contains("2 records&nbsp;-&nbsp;not sorted -", Browser.Html)
        ' Singleline lets .* span lines, so the pattern fixes the order: First, then the contact's
        ' three cells, then Second.
        Assert.True(Regex.IsMatch(Browser.Html, First & "<.*" & Contact & "</td>\s*<td>" & Lookup & "</td>\s*<td>555 9</td>.*>" & Second & "<", RegexOptions.Singleline))
        Assert.Contains("color:Purple;"">" & First & "<", Browser.Html)
    End Sub

    ''' <summary>
    ''' 25 customers at 10 a page give 3 pages of 10, 10 and 5. The Next tooltip counts the records
    ''' on the following page, so it reads 10 on page 1 and 5 on page 2.
    ''' </summary>
    <Fact>
    Public Sub TwentyFiveCustomersPageByTenWithTheirTooltipsAndByFive()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        For Count = 1 To 25
            CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        Next
        OpenList(Browser, Category)
        Assert.Contains("Page 1 of 3", Browser.Html)
        Assert.Equal("Go to Next 10 records > - {Alt}X", Title(Browser, "NextButton"))
        Browser.Click("NextButton")
        Assert.Contains("Page 2 of 3", Browser.Html)
        Assert.Equal("Go to Next 5 records > - {Alt}X", Title(Browser, "NextButton"))
        Assert.Equal("< Go to Previous 10 records - {Alt}V", Title(Browser, "PrevButton"))
        Browser.Click("LastButton")
        Assert.Contains("Page 3 of 3", Browser.Html)
        ' Each row has one field whose name ends in $butDelete", so counting them counts rows: 5
        ' on the last page and 10 on the first.
        Assert.Equal(5, Regex.Matches(Browser.Html, "\$butDelete""").Count)
        Browser.Click("PrevButton")
        Assert.Contains("Page 2 of 3", Browser.Html)
        Browser.Click("FirstButton")
        Assert.Contains("Page 1 of 3", Browser.Html)
        Assert.Equal(10, Regex.Matches(Browser.Html, "\$butDelete""").Count)
        Assert.Equal("First Page (you are viewing the first page)", Title(Browser, "FirstButton"))
        Assert.Equal("Previous Page (you are viewing the first page)", Title(Browser, "PrevButton"))
        ' "isabled" matches both "disabled" and "Disabled".
        Assert.Contains("isabled", Tag(Browser, "FirstButton"))
        Assert.Contains("isabled", Tag(Browser, "PrevButton"))

        ' At 5 a page, 25 records make 5 pages.
        Browser.PostBack("ddlPageSize", "ddlPageSize=5")
        Assert.Contains("Page 1 of 5", Browser.Html)
    End Sub

    <Fact>
    Public Sub FilterListsOnlyTheCategoryAndTheBoxesShowLocationAndFinancialColumns()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        ' Other goes into a new category, so the filter must hide it.
        Dim Other = CustomerAddTests.AddCustomer(Browser, Lookup, CustomerAddTests.AddRow(Browser, "Category.aspx", "add_CategoryDescrip"))
        Dim Name = CustomerAddTests.AddCustomer(Browser, Lookup, Category, "PostCode=PQ7", "PhoneNo=777 1234", "NoOfEmployees=4321")
        OpenList(Browser, Category)
        Assert.Contains(Name, Browser.Html)
        Assert.DoesNotContain(Other, Browser.Html)
        ' The location and financial columns stay hidden until their boxes are checked.
        Assert.DoesNotContain("<td>PQ7</td>", Browser.Html)
        Assert.DoesNotContain("<td>4321</td>", Browser.Html)
        ' Checking ckbLocation posts back and adds the PostCode and PhoneNo cells side by side,
        ' but not the financial ones.
        Browser.PostBack("ckbLocation", "ckbLocation=on")
        Assert.Contains("<td>PQ7</td><td>777 1234</td>", Browser.Html)
        Assert.DoesNotContain("<td>4321</td>", Browser.Html)
        Browser.PostBack("ckbFinancial", "ckbFinancial=on")
        ' The financial box adds NoOfEmployees followed by a balance shown as 0.00.
        Assert.Contains("<td>4321</td><td>0.00</td>", Browser.Html)
    End Sub

    <Fact>
    Public Sub SortByCustomerNameOrdersTheRows()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        Dim Later = Site.NewName("b"), Earlier = Site.NewName("a")
        CustomerAddTests.AddCustomer(Browser, Lookup, Category, "CustomerName=" & Later)
        CustomerAddTests.AddCustomer(Browser, Lookup, Category, "CustomerName=" & Earlier)
        OpenList(Browser, Category)
        ' Unsorted, Later precedes Earlier, which matches the order they were added.
        Assert.True(Browser.Html.IndexOf(Later) < Browser.Html.IndexOf(Earlier))
        Browser.PostBack(Browser.LinkTarget("Customer Name"))
        ' The header text now names the sort column.
        Assert.Contains("2 records&nbsp;-&nbsp;sorted by Customer Name -", Browser.Html)
        Assert.True(Browser.Html.IndexOf(Earlier) < Browser.Html.IndexOf(Later))
    End Sub

    <Fact>
    Public Sub DeleteOnTheSecondRowRemovesThatCustomerWithItsContactsAndNoOther()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        ' Names(1) is the middle customer and the only one given a contact. Its delete must remove
        ' it with its contact, raise no error and leave the other two.
        Dim Names = Enumerable.Range(1, 3).Select(Function(i) CustomerAddTests.AddCustomer(Browser, Lookup, Category)).ToList()
        CustomerAddTests.OpenOnEdit(Browser, Names(1))
        Browser.Click("butAdd")
        Browser.Click("butAddSave", "add_ContactName=" & Site.NewName("Con"), "add_Lookup=" & Browser.OptionValue("ddlLookupSelect", Lookup), "add_PhoneNo=1")
        OpenList(Browser, Category)
        Browser.Click(Browser.NameInRow(Names(1), "butDelete"))
        Assert.DoesNotContain("ERROR", Browser.Html)
        Assert.Contains("2 records", Browser.Html)
        Assert.DoesNotContain(Names(1), Browser.Html)
        Browser.Open("CustomerEdit.aspx")
        ' The edit page's selector then lacks the deleted customer but keeps both neighbours.
        Assert.Equal("", Browser.OptionValue("ddlRecordSelector", Names(1)))
        Assert.NotEqual("", Browser.OptionValue("ddlRecordSelector", Names(0)))
        Assert.NotEqual("", Browser.OptionValue("ddlRecordSelector", Names(2)))
    End Sub

    ''' <summary>
    ''' 11 customers at 10 a page leave one on page 2, which the Next tooltip calls "1 record", in
    ''' the singular.
    ''' </summary>
    <Fact>
    Public Sub DeletingTheOnlyRowOfTheLastPageShowsTheFirstPageAsTheOnlyOne()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        For Count = 1 To 11
            CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        Next
        OpenList(Browser, Category)
        Assert.Equal("Go to Next 1 record > - {Alt}X", Title(Browser, "NextButton"))
        Browser.Click("LastButton")
        Assert.Contains("Page 2 of 2", Browser.Html)
        ' Click uses the first field ending in $butDelete, which is the only row on page 2.
        Browser.Click("butDelete")
        Assert.DoesNotContain("ERROR", Browser.Html)
        Assert.Contains("10 records", Browser.Html)
        ' With 10 left, the list falls back to a single page and Next is disabled.
        Assert.Contains("Page 1 of 1", Browser.Html)
        Assert.Contains("isabled", Tag(Browser, "NextButton"))
    End Sub

    <Fact>
    Public Sub RowEditOpensThatCustomerAndTheToolbarRedirectsToEditAndNew()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        Dim Second = CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        OpenList(Browser, Category)
        Browser.Click(Browser.NameInRow(Second, "butEdit"))
        ' The row's edit button redirects, and the edit page then opened shows Second, the
        ' customer of that row.
        Assert.Equal("CustomerEdit.aspx", Browser.Location)
        Browser.Open(Browser.Location)
        Assert.Equal(Second, Browser.Value("CustomerName"))
        Browser.Open("Customer.aspx")
        Browser.Click("EditButton")
        Assert.Equal("CustomerEdit.aspx", Browser.Location)
        Browser.Open("Customer.aspx")
        Browser.Click("NewButton")
        Assert.Equal("CustomerAdd.aspx", Browser.Location)
    End Sub

    <Fact>
    Public Sub ExcelOpensTheReportOfTheChosenCategoryWhichNeedsALogin()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        Dim Other = CustomerAddTests.AddCustomer(Browser, Lookup, CustomerAddTests.AddRow(Browser, "Category.aspx", "add_CategoryDescrip"))
        Dim Name = CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        OpenList(Browser, Category)
        ' The user name is read from the list page's "User: " text so the report's footer can be
        ' checked against it.
        Dim User = Regex.Match(Browser.Html, "User: (\w+)").Groups(1).Value
        Browser.Click("ExcelButton")
        ' The Excel button answers with a script that opens the report, not with a redirect.
        Assert.StartsWith("<script>window.open('CustomerRpt.aspx');</script>", Browser.Html)
        Browser.Open("CustomerRpt.aspx")
        Assert.Equal("application/vnd.ms-excel", Browser.ContentType)
        Assert.Contains("Customer Report", Browser.Html)
        Assert.Contains("Printed by: " & User, Browser.Html)
        Assert.Contains(Name, Browser.Html)
        Assert.DoesNotContain(Other, Browser.Html)
        Assert.EndsWith("-- end of report --", Browser.Html)
        ' A new Site has its own empty cookie container and so no session. Open follows the
        ' redirects and returns the last page reached.
        Assert.Equal("Login.aspx", New Site().Open("CustomerRpt.aspx"))
    End Sub
End Class
