''' <summary>Editing a customer on CustomerEdit.aspx, and the grid of its contacts.</summary>
Public Class CustomerEditTests

    ''' <summary>
    ''' Clicks butAdd first because Click resolves each field name on the current page, and
    ''' FieldName fails its assert when add_ContactName is not there yet. LookupId must be an option
    ''' value, not the text shown.
    ''' </summary>
    Private Shared Sub AddContact(ByVal Browser As Site, ByVal Name As String, ByVal LookupId As String, ByVal PhoneNo As String)
        Browser.Click("butAdd")
        Browser.Click("butAddSave", "add_ContactName=" & Name, "add_Lookup=" & LookupId, "add_PhoneNo=" & PhoneNo)
    End Sub

    ''' <summary>Whether the contacts grid lists a row of these three cells.</summary>
    Private Shared Function Listed(ByVal Browser As Site, ByVal Name As String, ByVal Lookup As String, ByVal PhoneNo As String) As Boolean
        ' The three values go into the pattern unescaped, so they must hold no regex
        ' metacharacters; the names passed here come from Site.NewName. \s* allows whitespace
        ' between adjacent cells. Lookup is the shown text, not the option value.
        Return Regex.IsMatch(Browser.Html, Name & "</td>\s*<td>" & Lookup & "</td>\s*<td>" & PhoneNo & "</td>")
    End Function

    ''' <summary>
    ''' Opens the first of two customers that differ in PostCode and MailFlag, switches to the
    ''' second through the record selector, then clicks butPageItem2 with edited fields and expects
    ''' the second customer's stored values back.
    ''' </summary>
    <Fact>
    Public Sub SelectorShowsThePickedCustomerAndCancelBringsBackItsStoredValues()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        Dim First = CustomerAddTests.AddCustomer(Browser, Lookup, Category, "PostCode=PA")
        ' An empty value after "=" is Site's way to uncheck a box, and the asserts below read
        ' First as checked and Second as unchecked.
        Dim Second = CustomerAddTests.AddCustomer(Browser, Lookup, Category, "PostCode=PB", "MailFlag=")
        CustomerAddTests.OpenOnEdit(Browser, First)
        Assert.Equal("PA", Browser.Value("PostCode"))
        ' FormFields posts a checked box that has no value attribute as "on", so "on" here means
        ' checked.
        Assert.Equal("on", Browser.Value("MailFlag"))
        ' PostBack names ddlRecordSelector as __EVENTTARGET, as its AutoPostBack would.
        ' OptionValue turns the customer's name into the option's value.
        Browser.PostBack("ddlRecordSelector", "ddlRecordSelector=" & Browser.OptionValue("ddlRecordSelector", Second))
        Assert.Equal(Second, Browser.Value("CustomerName"))
        Assert.Equal("PB", Browser.Value("PostCode"))
        ' Value returns Nothing for an unchecked box, because FormFields leaves it out.
        Assert.Null(Browser.Value("MailFlag"))
        ' The posted edits must not survive: the asserts below expect Second exactly as it was
        ' stored.
        Browser.Click("butPageItem2", "CustomerName=changed", "PostCode=XX", "MailFlag=on")
        Assert.Equal(Second, Browser.Value("CustomerName"))
        Assert.Equal("PB", Browser.Value("PostCode"))
        Assert.Null(Browser.Value("MailFlag"))
    End Sub

    ''' <summary>
    ''' Changes every editable field, including a lookup and a category made here, and saves with
    ''' butPageItem1. It then reopens the customer under its new name and reads each value back.
    ''' </summary>
    <Fact>
    Public Sub SavedChangesStayAfterAReloadMarkedUnapproved()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        Dim OtherLookup = CustomerAddTests.AddRow(Browser, "Lookup.aspx", "add_LookupDescrip")
        Dim OtherCategory = CustomerAddTests.AddRow(Browser, "Category.aspx", "add_CategoryDescrip")
        CustomerAddTests.OpenOnEdit(Browser, CustomerAddTests.AddCustomer(Browser, Lookup, Category))
        ' Both option values are read now, because OptionValue only searches the current page.
        ' They are later compared with what the reloaded selects post.
        Dim LookupId = Browser.OptionValue("ddlLookupSelect", OtherLookup), CategoryId = Browser.OptionValue("ddlCategorySelect", OtherCategory)
        Dim Name = Site.NewName("Cust")
        Browser.Click("butPageItem1", "CustomerName=" & Name, "ddlLookupSelect=" & LookupId, "ddlCategorySelect=" & CategoryId,
                      "PostCode=PZ", "PhoneNo=999", "NoOfEmployees=40", "AccountBalance=12.5", "MailFlag=")
        Assert.DoesNotContain("ERROR", Browser.Html)
        ' OptionValue returns "" when no option has that text, so this checks that the filter list
        ' offers OtherCategory after the save.
        Assert.NotEqual("", Browser.OptionValue("ddlCategoryFilter", OtherCategory))

        ' Opening by Name works only if the save stored the new CustomerName.
        CustomerAddTests.OpenOnEdit(Browser, Name)
        Assert.Equal(LookupId, Browser.Value("ddlLookupSelect"))
        Assert.Equal(CategoryId, Browser.Value("ddlCategorySelect"))
        Assert.Equal("PZ", Browser.Value("PostCode"))
        Assert.Equal("999", Browser.Value("PhoneNo"))
        Assert.Equal("40", Browser.Value("NoOfEmployees"))
        ' The value is parsed with the invariant culture and compared as a decimal, so the number
        ' of decimal places shown does not matter.
        Assert.Equal(12.5D, Decimal.Parse(Browser.Value("AccountBalance"), Globalization.CultureInfo.InvariantCulture))
        Assert.Null(Browser.Value("MailFlag"))
        Assert.Contains("This record contains unapproved changes", Browser.Html)
    End Sub

    ''' <summary>
    ''' Puts First in Category and Second in a new category, and filters the edit page to Category.
    ''' It then moves First into the other category and reloads.
    ''' </summary>
    <Fact>
    Public Sub CategoryFilterNarrowsTheSelectorAndACustomerSavedIntoAnotherCategoryStaysPicked()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        Dim OtherCategory = CustomerAddTests.AddRow(Browser, "Category.aspx", "add_CategoryDescrip")
        Dim First = CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        Dim Second = CustomerAddTests.AddCustomer(Browser, Lookup, OtherCategory)
        Browser.Open("CustomerEdit.aspx")
        Browser.PostBack("ddlCategoryFilter", "ddlCategoryFilter=" & Browser.OptionValue("ddlCategoryFilter", Category))
        Assert.Equal(First, Browser.Value("CustomerName"))
        ' An empty OptionValue means the selector has no option for Second while the filter is on.
        Assert.Equal("", Browser.OptionValue("ddlRecordSelector", Second))

        ' Only ddlCategorySelect changes; every other field posts as the page shows it.
        Browser.Click("butPageItem1", "ddlCategorySelect=" & Browser.OptionValue("ddlCategorySelect", OtherCategory))
        ' The save answers with a redirect, so Html is empty and Location holds the target until
        ' Open loads it.
        Assert.Equal("CustomerEdit.aspx", Browser.Location)
        Browser.Open(Browser.Location)
        Assert.Equal(First, Browser.Value("CustomerName"))
        ' After the save the filter posts "0" rather than Category's option, while First stays
        ' chosen and its category select holds OtherCategory.
        Assert.Equal("0", Browser.Value("ddlCategoryFilter"))
        Assert.Equal(Browser.OptionValue("ddlCategorySelect", OtherCategory), Browser.Value("ddlCategorySelect"))
    End Sub

    <Fact>
    Public Sub OpenedOnTheListedCategoryAfterItsLastCustomerIsDeletedItMatchesNone()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        Dim Name = CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        CustomerTests.OpenList(Browser, Category)
        ' NameInRow returns the full name of the delete button in the row holding Name, so only
        ' that customer's row is clicked.
        Browser.Click(Browser.NameInRow(Name, "butDelete"))
        Browser.Open("CustomerEdit.aspx")
        Assert.Contains("No records match the selection criteria...", Browser.Html)
    End Sub

    ''' <summary>
    ''' Each case clicks one toolbar button on the edit page. Click does not follow redirects, so
    ''' Location holds the page it sends to.
    ''' </summary>
    <Theory>
    <InlineData("butPageItem3", "Customer.aspx")>
    <InlineData("butPageItem4", "CustomerAdd.aspx")>
    Public Sub BackAndAddNewRedirect(ByVal Button As String, ByVal Page As String)
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        CustomerAddTests.OpenOnEdit(Browser, CustomerAddTests.AddCustomer(Browser, Lookup, Category))
        Browser.Click(Button)
        Assert.Equal(Page, Browser.Location)
    End Sub

    <Fact>
    Public Sub ContactAddedThroughTheFooterIsListedAndEditUpdatesOrCancels()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        Dim OtherLookup = CustomerAddTests.AddRow(Browser, "Lookup.aspx", "add_LookupDescrip")
        Dim Customer = CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        CustomerAddTests.OpenOnEdit(Browser, Customer)
        ' The add_ fields are absent until butAdd is clicked, and absent again once the contact is
        ' saved.
        Assert.DoesNotContain("add_ContactName", Browser.Html)
        Dim Name = Site.NewName("Con"), Changed = Site.NewName("Con")
        ' The value is taken from the customer form's ddlLookupSelect but posted as add_Lookup,
        ' which relies on both lists carrying the same option values.
        AddContact(Browser, Name, Browser.OptionValue("ddlLookupSelect", OtherLookup), "555 1")
        Assert.True(Listed(Browser, Name, OtherLookup, "555 1"))
        Assert.DoesNotContain("add_ContactName", Browser.Html)

        Browser.Click(Browser.NameInRow(Name, "butEdit"))
        ' Before changing it, edit_Lookup must show the lookup saved with the contact.
        Assert.Equal(Browser.OptionValue("edit_Lookup", OtherLookup), Browser.Value("edit_Lookup"))
        Browser.Click("butUpdate", "edit_ContactName=" & Changed, "edit_Lookup=" & Browser.OptionValue("edit_Lookup", Lookup), "edit_PhoneNo=555 2")
        Assert.True(Listed(Browser, Changed, Lookup, "555 2"))

        Browser.Click(Browser.NameInRow(Changed, "butEdit"))
        ' Cancel posts altered values that must be thrown away; the row keeps the values from the
        ' update.
        Browser.Click("butCancel", "edit_ContactName=zzz", "edit_PhoneNo=000")
        Assert.True(Listed(Browser, Changed, Lookup, "555 2"))
        ' Reopening the customer rebuilds the grid from stored data, which shows the update was
        ' kept.
        CustomerAddTests.OpenOnEdit(Browser, Customer)
        Assert.True(Listed(Browser, Changed, Lookup, "555 2"))
    End Sub

    <Fact>
    Public Sub ContactsSortByNameAndDeleteRemovesOne()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        CustomerAddTests.OpenOnEdit(Browser, CustomerAddTests.AddCustomer(Browser, Lookup, Category))
        Dim LookupId = Browser.OptionValue("ddlLookupSelect", Lookup)
        Dim Later = Site.NewName("b"), Earlier = Site.NewName("a")
        AddContact(Browser, Later, LookupId, "1")
        AddContact(Browser, Earlier, LookupId, "2")
        ' Before sorting, Later, whose name starts with "b", comes first.
        Assert.True(Browser.Html.IndexOf(Later) < Browser.Html.IndexOf(Earlier))
        ' LinkTarget reads the __doPostBack target of the Contact Name header link.
        Browser.PostBack(Browser.LinkTarget("Contact Name"))
        ' Sorted by name, the "a" prefix puts Earlier ahead of Later.
        Assert.True(Browser.Html.IndexOf(Earlier) < Browser.Html.IndexOf(Later))
        Browser.Click(Browser.NameInRow(Later, "butDelete"))
        Assert.DoesNotContain(Later, Browser.Html)
        Assert.True(Listed(Browser, Earlier, Lookup, "2"))
    End Sub

    ''' <summary>
    ''' Puts one contact row in edit mode, then tries three page buttons, the category filter and
    ''' the record selector. Each try must be refused.
    ''' </summary>
    <Fact>
    Public Sub WithAContactEditOpenThePageButtonsSelectorAndFilterAskToSaveOrCancelFirst()
        Dim Lookup = "", Category = ""
        Dim Browser = CustomerAddTests.Start(Lookup, Category)
        Dim Customer = CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        Dim Other = CustomerAddTests.AddCustomer(Browser, Lookup, Category)
        CustomerAddTests.OpenOnEdit(Browser, Customer)
        Dim Name = Site.NewName("Con")
        AddContact(Browser, Name, Browser.OptionValue("ddlLookupSelect", Lookup), "1")
        Browser.Click(Browser.NameInRow(Name, "butEdit"))
        ' Location is Nothing when no redirect happened, so a refusal is an ordinary page that
        ' shows the warning and still holds the edit_ fields.
        Dim Refused = Sub()
                          Assert.Null(Browser.Location)
                          Assert.Contains("Please save or cancel the Contact update before continuing!!!", Browser.Html)
                          Assert.Contains("edit_ContactName", Browser.Html)
                      End Sub
        ' A changed CustomerName makes sure the save is refused too, and not only navigation.
        Browser.Click("butPageItem1", "CustomerName=changed")
        Refused()
        Browser.Click("butPageItem3")
        Refused()
        Browser.Click("butPageItem4")
        Refused()
        Browser.PostBack("ddlCategoryFilter", "ddlCategoryFilter=" & Browser.OptionValue("ddlCategoryFilter", Category))
        Refused()
        ' The selector posts Other's option; like the filter, it must not switch the record.
        Browser.PostBack("ddlRecordSelector", "ddlRecordSelector=" & Browser.OptionValue("ddlRecordSelector", Other))
        Refused()
        ' The contact name is still an input's value after all five refusals, so the edit row was
        ' kept throughout.
        Assert.Contains("value=""" & Name & """", Browser.Html)
        CustomerAddTests.OpenOnEdit(Browser, Customer)
    End Sub
End Class
