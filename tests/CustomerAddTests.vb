''' <summary>Adding a customer on CustomerAdd.aspx, and the lookup value and category it then holds on to.</summary>
Public Class CustomerAddTests

    ''' <summary>Adds a row through the footer of Lookup.aspx or Category.aspx; returns its description.</summary>
    Friend Shared Function AddRow(ByVal Browser As Site, ByVal Page As String, ByVal Field As String) As String
        Dim Name = Site.NewName("t")
        Browser.Open(Page)
        Browser.Click("butAdd")
        Browser.Click("butAddSave", Field & "=" & Name)
        ' A failed add stops the calling test here, before any customer refers to the row.
        Assert.Contains(Name, Browser.Html)
        Return Name
    End Function

    ''' <summary>Logs a new user in and makes a lookup value and a category for the test.</summary>
    Friend Shared Function Start(ByRef Lookup As String, ByRef Category As String) As Site
        Dim Browser As New Site
        Browser.Login(Site.NewName("u"))
        ' The returned descriptions are the text that AddCustomer picks in the drop-downs and that
        ' the delete test finds in grid rows.
        Lookup = AddRow(Browser, "Lookup.aspx", "add_LookupDescrip")
        Category = AddRow(Browser, "Category.aspx", "add_CategoryDescrip")
        Return Browser
    End Function

    ''' <summary>Saves a customer on CustomerAdd.aspx (Values override the defaults); returns its name.</summary>
    Friend Shared Function AddCustomer(ByVal Browser As Site, ByVal Lookup As String, ByVal Category As String, ByVal ParamArray Values() As String) As String
        Dim Name = Site.NewName("Cust")
        Browser.Open("CustomerAdd.aspx")
        ' Values are appended after these defaults, so an override such as "NoOfEmployees=abc"
        ' follows the default for the same field in the posted list.
        Dim Fields As New List(Of String) From {"CustomerName=" & Name, "PostCode=PC1", "PhoneNo=555 0101", "NoOfEmployees=12", "MailFlag=on",
            "ddlLookupSelect=" & Browser.OptionValue("ddlLookupSelect", Lookup), "ddlCategorySelect=" & Browser.OptionValue("ddlCategorySelect", Category)}
        Fields.AddRange(Values)
        ' The tests below use butPageItem1 as save, butPageItem2 as clear and butPageItem3 as
        ' return.
        Browser.Click("butPageItem1", Fields.ToArray())
        Return Name
    End Function

    ''' <summary>Opens CustomerEdit.aspx and picks the customer Name in the record selector.</summary>
    Friend Shared Sub OpenOnEdit(ByVal Browser As Site, ByVal Name As String)
        Browser.Open("CustomerEdit.aspx")
        ' The record selector is changed by a postback that carries the chosen value, not by a
        ' button click.
        Browser.PostBack("ddlRecordSelector", "ddlRecordSelector=" & Browser.OptionValue("ddlRecordSelector", Name))
        Assert.Equal(Name, Browser.Value("CustomerName"))
    End Sub

    <Fact>
    Public Sub SavedCustomerClearsTheFormAndShowsOnEditAsEnteredAndNew()
        Dim Lookup = "", Category = ""
        Dim Browser = Start(Lookup, Category)
        Dim Name = AddCustomer(Browser, Lookup, Category)
        Assert.DoesNotContain("ERROR", Browser.Html)
        ' After a save, the form is reset: text boxes are empty, employees are back to 0, and
        ' MailFlag is unchecked, which Value reports as Nothing.
        Assert.Equal("", Browser.Value("CustomerName"))
        Assert.Equal("", Browser.Value("PostCode"))
        Assert.Equal("0", Browser.Value("NoOfEmployees"))
        Assert.Null(Browser.Value("MailFlag"))

        OpenOnEdit(Browser, Name)
        Assert.Equal(Browser.OptionValue("ddlLookupSelect", Lookup), Browser.Value("ddlLookupSelect"))
        Assert.Equal(Browser.OptionValue("ddlCategorySelect", Category), Browser.Value("ddlCategorySelect"))
        Assert.Equal("PC1", Browser.Value("PostCode"))
        Assert.Equal("555 0101", Browser.Value("PhoneNo"))
        Assert.Equal("12", Browser.Value("NoOfEmployees"))
        ' The form never sets AccountBalance, so the saved customer must hold 0. The invariant
        ' culture keeps the parse independent of the machine's decimal separator.
        Assert.Equal(0D, Decimal.Parse(Browser.Value("AccountBalance"), Globalization.CultureInfo.InvariantCulture))
        Assert.Equal("on", Browser.Value("MailFlag"))
        ' The edit page must mark the customer as new and not as having pending changes.
        Assert.Contains("This is a new record", Browser.Html)
        Assert.DoesNotContain("unapproved changes", Browser.Html)
    End Sub

    <Fact>
    Public Sub NoOfEmployeesThatIsNoNumberShowsTheErrorAndSavesNothing()
        Dim Lookup = "", Category = ""
        Dim Browser = Start(Lookup, Category)
        Dim Name = AddCustomer(Browser, Lookup, Category, "NoOfEmployees=abc")
        ' The error names where it happened, and the form keeps the entered name so that the user
        ' can correct it.
        Assert.Contains("ERROR: ", Browser.Html)
        Assert.Contains("Location: OnButtonClick()", Browser.Html)
        Assert.Equal(Name, Browser.Value("CustomerName"))
        Browser.Open("CustomerEdit.aspx")
        ' The test expects "" when no option has this text, so the failed save stored no customer.
        Assert.Equal("", Browser.OptionValue("ddlRecordSelector", Name))
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheFormAndReturnOpensTheCustomerList()
        Dim Browser As New Site
        Browser.Login(Site.NewName("u"))
        Browser.Open("CustomerAdd.aspx")
        ' The fields are filled in the same post as Clear, so the checks below show that every
        ' entered value was dropped.
        Browser.Click("butPageItem2", "CustomerName=x", "PostCode=P", "PhoneNo=1", "NoOfEmployees=7", "MailFlag=on")
        Assert.Equal("", Browser.Value("CustomerName"))
        Assert.Equal("", Browser.Value("PostCode"))
        Assert.Equal("", Browser.Value("PhoneNo"))
        Assert.Equal("0", Browser.Value("NoOfEmployees"))
        Assert.Null(Browser.Value("MailFlag"))
        Browser.Click("butPageItem3")
        ' Return must land on the customer list, as Location shows.
        Assert.Equal("Customer.aspx", Browser.Location)
    End Sub

    <Theory>
    <InlineData("Lookup.aspx", "This lookup value is in use and cannot be deleted.")>
    <InlineData("Category.aspx", "This category is in use and cannot be deleted.")>
    Public Sub DeletingALookupOrCategoryACustomerUsesShowsTheRefusalAndKeepsTheRow(ByVal Page As String, ByVal Message As String)
        Dim Lookup = "", Category = ""
        Dim Browser = Start(Lookup, Category)
        AddCustomer(Browser, Lookup, Category)
        ' The row to delete is found by the description made in Start, which the customer just
        ' saved refers to.
        Dim Row = If(Page = "Lookup.aspx", Lookup, Category)
        Browser.Open(Page)
        Browser.Click(Browser.NameInRow(Row, "butDelete"))
        Assert.Contains(Message, Browser.Html)
        ' The page is reopened, so the check reads the table as stored and not the refusal
        ' response.
        Browser.Open(Page)
        Assert.Contains(Row, Browser.Html)
    End Sub
End Class
