Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data 'Provides access to data: that is, DataSet, DataRow, etc
Imports System.Data.SqlClient 'Provides specific access to the SQL server

''' <summary>
''' Lets a user pick one customer, edit and save its fields through a stored procedure, and manage
''' that customer's contacts in a sortable DataGrid that supports inline edit, add and delete. On
''' the first request, Page_Load fills the filter, lookup and category lists and the customer
''' selector, restores any category and customer carried in Session, and calls RecordDetailGet.
''' RecordDetailGet loads the chosen customer and then calls MyGridDataGet to bind its contacts.
''' litUpdateFlag holds "Y" while a grid row is being edited or added, and the selection, button,
''' sort, edit, delete and add handlers refuse to act while it is set. Each data step writes
''' failures into litErrMessage and returns False, which halts the chain of calls.
''' </summary>
Public Class CustomerEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filled by dgPopulateDropDownLists with a single table, "LookupDataTable"; AddEdit and
    ''' GetLookupDataIndex read that table. As a plain field it starts empty on each request, so it
    ''' must be filled earlier in the same request.
    ''' </summary>
    Public gDs As DataSet 
    ''' <summary>
    ''' Gets gTitleText as its inner text from LiteralsSet on every request, postbacks included.
    ''' </summary>
    Public title As HtmlGenericControl
    ''' <summary>
    ''' Used as the page title and breadcrumb text, and as the prefix of every error "Location",
    ''' e.g. "Edit Customer Data: Page_Load()".
    ''' </summary>
    Private gTitleText As String = "Edit Customer Data"

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Category filter. Its selected value is copied into Session("tempCategoryId"), which limits
    ''' the customers shown in ddlRecordSelector; a value of 0 or less counts as no filter in
    ''' OnButtonClick.
    ''' </summary>
    Protected WithEvents ddlCategoryFilter As DropDownList
    ''' <summary>
    ''' Each item's value is a customer id. RecordDetailGet and spCustomerSet both take the selected
    ''' value as the record to load or save.
    ''' </summary>
    Protected WithEvents ddlRecordSelector As DropDownList
    ''' <summary>
    ''' Holds the id of the loaded customer as text. MyGridDataGet, dgMyGrid_Update and AddSave read
    ''' it back, so it must be set before the grid is bound.
    ''' </summary>
    Protected WithEvents CustomerId As Literal
    Protected WithEvents CustomerName As TextBox
    Protected WithEvents ddlLookupSelect As DropDownList
    Protected WithEvents ddlCategorySelect As DropDownList
    Protected WithEvents PostCode As TextBox
    Protected WithEvents PhoneNo As TextBox
    Protected WithEvents NoOfEmployees As TextBox
    Protected WithEvents AccountBalance As TextBox
    Protected WithEvents MailFlag As CheckBox
    Protected WithEvents dgMyGrid As DataGrid
    Protected WithEvents litPageName As Literal
    Protected WithEvents litLoadedAt As Literal
    Protected WithEvents MyBottomNav As ucBottomNav
    Protected WithEvents MyMenu As ucMenu
    Protected WithEvents hlBranchInfo0 As HyperLink
    Protected WithEvents litBranchInfo1 As Literal
    Protected WithEvents hlBranchInfo1 As HyperLink
    Protected WithEvents litBranchInfo2 As Literal
    Protected WithEvents hlBranchInfo2 As HyperLink
    Protected WithEvents litTransFlag1 As Literal
    Protected WithEvents litTransFlag2 As Literal
    Protected WithEvents litErrMessage As Literal
    ''' <summary>
    ''' "Y" while a grid row is in edit or add mode and "N" otherwise. It keeps its text across
    ''' postbacks, so it acts as the page's pending-change lock.
    ''' </summary>
    Protected WithEvents litUpdateFlag As Literal
    ''' <summary>
    ''' Set to 0 in OnButtonClick's Finally and to 1 after a successful save and reselect.
    ''' </summary>
    Protected WithEvents txbSavedFlag As TextBox
    ''' <summary>
    ''' Stores the grid's current sort expression between postbacks; MyGridDataGet applies it to the
    ''' DataView on every bind.
    ''' </summary>
    Protected WithEvents litSortField As Literal
#End Region

    ''' <summary>
    ''' LiteralsSet runs on every request. The lists and the record are loaded only on the first
    ''' request, because on a postback the bound lists come back through view state and the event
    ''' handlers reload data.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Text that goes after "Location:" in error messages raised here.
        Dim MyMsg As String = gTitleText & ": Page_Load()"

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If SecurityValidate() = False Then Exit Sub
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        LiteralsSet()


        If Not IsPostBack Then
            ' The filter list has to be bound before the Session category is reselected below,
            ' because FindByValue searches only existing items.
            If PopulateDropDownLists() = False Then Exit Sub
            If PopulateSelectDropDownList() = False Then Exit Sub

            ' A positive category id stored in Session by SelectionCriteriaChanged is reselected
            ' in the filter. PopulateSelectDropDownList has already used the same Session value,
            ' so the filter and the customer list agree.
            If Session("tempCategoryId") > 0 Then
                Try
                    With ddlCategoryFilter
                        .ClearSelection()
                        ' FindByValue returns Nothing when no item has that value, so setting
                        ' Selected throws; the Catch turns that into an on-page error and
                        ' Page_Load goes on.
                        .Items.FindByValue(CStr(Session("tempCategoryId"))).Selected = True
                    End With
                Catch MyExcept1 As Exception
                    litErrMessage.Text = "ERROR: " & MyExcept1.Message() & _
                        "<br>Please note down/screenshot this message and report to Administrator" & _
                        "<br>Location: " & MyMsg
                End Try
            End If


            ' OnButtonClick places a customer id here before redirecting to this page. The id is
            ' cleared once it has been reselected, so a later fresh load starts from the list
            ' default.
            If Session("tempCustomerId") > 0 Then
                Try
                    With ddlRecordSelector
                        .ClearSelection()
                        .Items.FindByValue(CStr(Session("tempCustomerId"))).Selected = True
                    End With
                    Session("tempCustomerId") = 0
                Catch MyExcept2 As Exception
                    litErrMessage.Text = "ERROR: " & MyExcept2.Message() & _
                        "<br>Please note down/screenshot this message and report to Administrator" & _
                        "<br>Location: " & MyMsg
                End Try
            End If

            ' SelectedItem is Nothing only when the selector has no items, meaning no customer
            ' matched the category filter.
            If ddlRecordSelector.SelectedItem Is Nothing Then
                litErrMessage.Text = "No records match the selection criteria..."
                Exit Sub
            End If
            If RecordDetailGet(CInt(ddlRecordSelector.SelectedItem.Value)) = False Then Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Page_Load returns before doing anything else when this returns False.
    ''' </summary>
    Private Function SecurityValidate() As Boolean
        Dim ErrFlag As Boolean = False

        If ErrFlag = True Then
            Return (False)
        Else
            Return (True)
        End If
    End Function


    ''' <summary>
    ''' Builds the breadcrumb "Main Menu &gt; Customer &gt; Edit" from three hyperlinks, using
    ''' "&amp;nbsp;&gt;&amp;nbsp;" literals as separators.
    ''' </summary>
    Private Sub LiteralsSet()
        title.InnerText = gTitleText
        litPageName.Text = gTitleText

        hlBranchInfo0.NavigateUrl = "Main.aspx"
        hlBranchInfo0.Text = "Main Menu"

        litBranchInfo1.Text = "&nbsp;>&nbsp;"
        hlBranchInfo1.NavigateUrl = "Customer.aspx"
        hlBranchInfo1.Text = "Customer"

        litBranchInfo2.Text = "&nbsp;>&nbsp;"
        hlBranchInfo2.NavigateUrl = "CustomerEdit.aspx"
        hlBranchInfo2.Text = "Edit"

    End Sub

    ''' <summary>
    ''' Has no Handles clause. The sender is read late-bound for its CommandArgument: "101" saves,
    ''' "102" reloads, "103" goes to Customer.aspx and "104" goes to CustomerAdd.aspx.
    ''' </summary>
    Protected Sub OnButtonClick(ByVal sender As Object, ByVal e As EventArgs) 


        Dim MyMsg As String = gTitleText & ": OnButtonClick()"
        Dim MyCommandArgument As String
        Dim MyConnectionString As String
        ' Created up front so the Finally can test MyCmd.Connection even when Open fails before
        ' the connection is assigned.
        Dim MyCmd As New SqlCommand()
        Dim MyParam As SqlParameter
        Dim MyRecId As Integer


        CheckUpdateFlag:
        ' Every button action is blocked while a contact row is being edited or added, redirects
        ' included, so a pending grid change is never silently dropped.
        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the Contact update before continuing!!!"
            Exit Sub
        Else
            litErrMessage.Text = ""
        End If


        '------------------------------------------
        MyCommandArgument = sender.CommandArgument 'Get button's commandargument
        '------------------------------------------

        Select Case MyCommandArgument
            Case "101" 'Save changes

                'Get the connection string from web.config
                Try
                    ' Reads the "ConnString" appSettings key directly, whereas most other methods
                    ' here go through ConnectionStringGet.
                    MyConnectionString = System.Configuration.ConfigurationSettings.AppSettings("ConnString")
                Catch MyException As Exception
                    litErrMessage.Text = "ERROR: Failed to get SQL Connection string" & _
                "<br>Please note down/screenshot this message and report to Administrator" & _
                "<br>Location: OnButtonClick()"
                    Exit Sub
                End Try


                'Initialise new sqlconnection               
                Dim MyConnection As New SqlConnection
                MyConnection.ConnectionString = MyConnectionString
                'Open SQL connection
                Try
                    MyConnection.Open()
                    ' Because CommandType is StoredProcedure, SqlClient binds the parameters below
                    ' to spCustomerSet by name, so each name has to match the procedure's declared
                    ' parameter.
                    MyCmd.Connection = MyConnection
                    MyCmd.CommandText = "spCustomerSet" 'Stored proc name
                    MyCmd.CommandType = CommandType.StoredProcedure

                    MyParam = New SqlParameter("@CustomerId", SqlDbType.Int)
                    ' The value is the selected item's string, e.g. "42". It is converted to Int
                    ' when the command runs.
                    MyParam.Value = ddlRecordSelector.SelectedItem.Value
                    MyCmd.Parameters.Add(MyParam)

                    MyParam = New SqlParameter("@CustomerName", SqlDbType.VarChar, 100)
                    MyParam.Value = CustomerName.Text
                    MyCmd.Parameters.Add(MyParam)

                    MyParam = New SqlParameter("@LookupId", SqlDbType.Int)
                    MyParam.Value = ddlLookupSelect.SelectedItem.Value
                    MyCmd.Parameters.Add(MyParam)

                    MyParam = New SqlParameter("@CategoryId", SqlDbType.Int)
                    MyParam.Value = ddlCategorySelect.SelectedItem.Value
                    MyCmd.Parameters.Add(MyParam)

                    MyParam = New SqlParameter("@PostCode", SqlDbType.VarChar, 15)
                    MyParam.Value = PostCode.Text
                    MyCmd.Parameters.Add(MyParam)

                    MyParam = New SqlParameter("@PhoneNo", SqlDbType.VarChar, 15)
                    MyParam.Value = PhoneNo.Text
                    MyCmd.Parameters.Add(MyParam)

                    MyParam = New SqlParameter("@NoOfEmployees", SqlDbType.Int)
                    ' Raw text goes into an Int parameter: "25" converts to 25, while "" or "abc"
                    ' fails at ExecuteNonQuery and is reported by the general Catch.
                    MyParam.Value = NoOfEmployees.Text
                    MyCmd.Parameters.Add(MyParam)

                    MyParam = New SqlParameter("@AccountBalance", SqlDbType.Money)
                    ' Text such as "1500.50" is converted to Money when the command runs; text
                    ' that cannot be converted fails the same way as NoOfEmployees.
                    MyParam.Value = AccountBalance.Text
                    MyCmd.Parameters.Add(MyParam)

                    MyParam = New SqlParameter("@MailFlag", SqlDbType.Bit)
                    ' The checkbox is mapped to a bit explicitly: checked is 1 and unchecked is 0.
                    If MailFlag.Checked Then
                        MyParam.Value = 1
                    Else
                        MyParam.Value = 0
                    End If
                    MyCmd.Parameters.Add(MyParam)

                    MyCmd.ExecuteNonQuery()
                Catch MySqlException As SqlException
                    ' SQL Server gives number 50000 to errors raised with a plain message string,
                    ' so the procedure's own text is shown as is. Any other number gets the full
                    ' diagnostic wrapper.
                    If MySqlException.Number = 50000 Then
                        'Internally handled error
                        litErrMessage.Text = MySqlException.Message
                    Else
                        'A SQL error
                        litErrMessage.Text = "SQL ERROR: " & MySqlException.Number.ToString & _
                            "<br>" & MySqlException.Message & _
                            "<br>Please note down/screenshot this message and report to Administrator" & _
                            "<br>Location: OnButtonClick()"
                    End If
                    Exit Sub
                Catch MyException As Exception
                    litErrMessage.Text = "ERROR: " & MyException.Message & _
                        "<br>Please note down/screenshot this message and report to Administrator" & _
                        "<br>Location: OnButtonClick()"
                    Exit Sub
                Finally
                    txbSavedFlag.Text = 0 '0=text in text-boxes untreated (not having htmlEncode called)
                    ' Once assigned, MyCmd.Connection is the same object as MyConnection, and
                    ' closing a closed connection does nothing, so both checks are harmless. If
                    ' Open threw, MyCmd.Connection is still Nothing.
                    If Not MyCmd.Connection Is Nothing Then
                        MyCmd.Connection.Close()
                    End If
                    If Not MyConnection Is Nothing Then
                        MyConnection.Close()
                    End If
                End Try

                ' Runs after a successful save when the customer's category no longer matches the
                ' filter. With filter 3 and a customer moved to category 5, the customer would
                ' drop out of the filtered list, so the filter is cleared, the id is stashed in
                ' Session, and Page_Load reselects it after the redirect. With no filter (0 or
                ' less), only the three lists are refilled.
                If ddlCategorySelect.SelectedItem.Value <> ddlCategoryFilter.SelectedItem.Value Then
                    ' CDbl compares the filter value as a number, so a value like "0" counts as
                    ' "no filter".
                    If CDbl(ddlCategoryFilter.SelectedItem.Value) > 0 Then
                        Session("tempCategoryId") = 0
                        Session("tempCustomerId") = ddlRecordSelector.SelectedItem.Value
                        Response.Redirect("CustomerEdit.aspx")
                        Exit Sub
                    Else
                        If PopulateDropDownLists() = False Then Exit Sub
                    End If
                End If
                ' The id is captured first, because rebinding the selector resets its selection.
                MyRecId = CInt(ddlRecordSelector.SelectedItem.Value)
                If PopulateSelectDropDownList() = False Then Exit Sub
                Try
                    With ddlRecordSelector
                        .ClearSelection()
                        ' Puts the selector back on the saved customer. If the customer is missing
                        ' from the refreshed list, FindByValue returns Nothing and the Catch
                        ' reports it.
                        .Items.FindByValue(CStr(MyRecId)).Selected = True
                    End With
                Catch MyException As Exception
                    litErrMessage.Text = "ERROR: " & MyException.Message() & _
                        "<br>Please note down/screenshot this message and report to Administrator" & _
                        "<br>Location: " & MyMsg
                End Try
                txbSavedFlag.Text = 1  '1=text in text-boxes has been treated by encodeHTML script (so must be decoded befre save to database by this script)
                ' Reloads the fields from the database, so the form shows what spCustomerSet
                ' actually stored.
                If RecordDetailGet(CInt(ddlRecordSelector.SelectedItem.Value)) = False Then Exit Sub

            Case "102" 'Cancel changes and redisplay
                ' Cancelling throws away the typed values by reloading the stored record for the
                ' selected customer.
                If RecordDetailGet(CInt(ddlRecordSelector.SelectedItem.Value)) = False Then Exit Sub

            Case "103"
                Response.Redirect("Customer.aspx")

            Case "104"
                Response.Redirect("CustomerAdd.aspx")

            Case Else
                ' Reached for any CommandArgument other than 101 to 104.
                litErrMessage.Text = "ERROR: Unexpected button argument: " & MyCommandArgument & _
                    "<br>Please note down/screenshot this message and report to Administrator" & _
                    "<br>Location: " & MyMsg
        End Select

    End Sub '--OnButtonClick

    ''' <summary>
    ''' Binds ddlRecordSelector to the rows returned by spCustomerGetIds, optionally filtered by the
    ''' category in Session("tempCategoryId"). Returns True only when the bind completes.
    ''' </summary>
    Private Function PopulateSelectDropDownList() As Boolean
        'Returns true if data successfully populated

        Dim MyDs As DataSet
        Dim MyConnection As SqlConnection
        Dim MyDataAdapter As SqlDataAdapter
        Dim MySql As String
        Dim MyConnectionString As String
        Dim MyMsg As String = gTitleText & ": PopulateSelectDropDownList()"
        Dim MyCategoryId As String
        Dim MyParam As SqlParameter

        ' The function's result is set to False first, so every early Exit Function reports
        ' failure; only the last line sets True.
        PopulateSelectDropDownList = False

        'Get the connection string
        If ConnectionStringGet(MyConnectionString, litErrMessage, gTitleText) = False Then Exit Function


        'Initialise new sqlconnection               
        MyConnection = New SqlConnection
        MyConnection.ConnectionString = MyConnectionString


        'Open SQL connection
        MySql = "exec spCustomerGetIds "
        ' A missing Session value gives no text. In that case neither the placeholder nor the
        ' parameter is added and the procedure runs without @CategoryId.
        MyCategoryId = CStr(Session("tempCategoryId"))
        If MyCategoryId <> "" Then
            ' Makes the batch "exec spCustomerGetIds @CategoryId". The placeholder and the
            ' parameter added below are gated by the same test, so the variable is always declared
            ' when it is used. For example, Session "3" sends @CategoryId = '3'.
            MySql &= "@CategoryId"
        End If
        MyDs = New DataSet
        Try
            'Connect and fill dataset
            MyConnection.Open()

            MyDataAdapter = New SqlDataAdapter(MySql, MyConnection)
            If MyCategoryId <> "" Then
                ' The category id is sent as VarChar 50, not Int, and "0" is passed through like
                ' any other value.
                MyParam = New SqlParameter("@CategoryId", SqlDbType.VarChar, 50)
                MyParam.Value = MyCategoryId
                MyDataAdapter.SelectCommand.Parameters.Add(MyParam)
            End If
            MyDataAdapter.Fill(MyDs, "dsMyLookupData")

            ' The selector shows the filled table's default view, in the order the procedure
            ' returns.
            ddlRecordSelector.DataSource = MyDs.Tables("dsMyLookupData").DefaultView
            ddlRecordSelector.DataBind()

        Catch MySqlException As SqlException
            ' SQL Server reserves error numbers of 50000 and above for user-defined messages, so
            ' those are shown as raised.
            If MySqlException.Number >= 50000 Then
                'Internally handled error
                litErrMessage.Text = MySqlException.Message
            Else
                'A SQL error
                litErrMessage.Text = "SQL ERROR: " & MySqlException.Number.ToString & _
                    "<br>" & MySqlException.Message & _
                    "<br>Please note down/screenshot this message and report to Administrator" & _
                    "<br>Location: " & MyMsg
            End If
            Exit Function
        Catch MyException As Exception
            litErrMessage.Text = "ERROR: " & MyException.Message & _
                "<br>Please note down/screenshot this message and report to Administrator" & _
                "<br>Location: " & MyMsg
            Exit Function
        Finally
            If Not MyConnection Is Nothing Then
                MyConnection.Close()
            End If
        End Try

        'Everything OK
        PopulateSelectDropDownList = True


    End Function '--PopulateSelectDropDownList


    ''' <summary>
    ''' Opens one connection and runs three procedures, each into its own table of a single DataSet,
    ''' binding each table to one list: the category filter, the lookup select and the category
    ''' select. If any step fails, the later lists are left unbound and the function returns False.
    ''' </summary>
    Private Function PopulateDropDownLists() As Boolean
        'Returns true if data successfully populated

        Dim MyDs As DataSet
        Dim MyConnection As SqlConnection
        Dim MyDataAdapter As SqlDataAdapter
        Dim MySql As String
        Dim MyConnectionString As String
        Dim MyMsg As String = gTitleText & ": PopulateDropDownLists()"

        ' The result starts as False so that any early exit reports failure.
        PopulateDropDownLists = False

        'Get the connection string
        If ConnectionStringGet(MyConnectionString, litErrMessage, gTitleText) = False Then Exit Function

        'Initialise new sqlconnection               
        MyConnection = New SqlConnection
        MyConnection.ConnectionString = MyConnectionString

        MyDs = New DataSet
        Try
            'Connect
            MyConnection.Open()

            'Populating ddlCategoryFilter
            MySql = "exec spCategoryGetUsed" 'Stored proc name
            ' A new adapter is made for each procedure, all sharing the connection that is already
            ' open.
            MyDataAdapter = New SqlDataAdapter(MySql, MyConnection)
            MyDataAdapter.Fill(MyDs, "FilterDataTable1")
            ddlCategoryFilter.DataSource = MyDs.Tables("FilterDataTable1").DefaultView
            ddlCategoryFilter.DataBind()


            'Populating ddlLookupSelect
            MySql = "exec spLookupGetAll" 'Stored proc name
            ' spLookupGetAll is also what dgPopulateDropDownLists runs to fill gDs for the grid's
            ' drop-downs.
            MyDataAdapter = New SqlDataAdapter(MySql, MyConnection)
            MyDataAdapter.Fill(MyDs, "LookupDataTable1")
            ddlLookupSelect.DataSource = MyDs.Tables("LookupDataTable1").DefaultView
            ddlLookupSelect.DataBind()


            'Populating ddlCategorySelect
            MySql = "exec spCategoryGetIds" 'Stored proc name
            MyDataAdapter = New SqlDataAdapter(MySql, MyConnection)
            MyDataAdapter.Fill(MyDs, "LookupDataTable2")
            ddlCategorySelect.DataSource = MyDs.Tables("LookupDataTable2").DefaultView
            ddlCategorySelect.DataBind()

        Catch MySqlException As SqlException
            If MySqlException.Number >= 50000 Then
                'Internally handled error
                litErrMessage.Text = MySqlException.Message
            Else
                'A SQL error
                litErrMessage.Text = "SQL ERROR: " & MySqlException.Number.ToString & _
                    "<br>" & MySqlException.Message & _
                    "<br>Please note down/screenshot this message and report to Administrator" & _
                    "<br>Location: " & MyMsg
            End If
            Exit Function
        Catch MyException As Exception
            litErrMessage.Text = "ERROR: " & MyException.Message & _
                "<br>Please note down/screenshot this message and report to Administrator" & _
                "<br>Location: " & MyMsg
            Exit Function
        Finally
            If Not MyConnection Is Nothing Then
                MyConnection.Close()
            End If
        End Try


        'Everything OK
        PopulateDropDownLists = True


    End Function '--PopulateDropDownLists


    ''' <summary>
    ''' Loads one customer by id into the form fields, then binds that customer's contacts. Returns
    ''' True only when exactly one row came back and the grid bound successfully.
    ''' </summary>
    Private Function RecordDetailGet(ByVal argRecordId As Integer) As Boolean
        'Returns true if data successfully retrieved
        Dim MyDs As DataSet
        Dim MyConnection As SqlConnection
        Dim MyDataAdapter As SqlDataAdapter
        Dim MySql As String
        Dim MyMsg As String = gTitleText & ": RecordDetailGet()"
        Dim MyRowCount As Integer = 0
        Dim MyConnectionString As String
        Dim TempStr As String

        RecordDetailGet = False

        ' The id is an Integer, so it is concatenated as digits, e.g. 42 gives "exec
        ' spCustomerGetOne 42".
        MySql = "exec spCustomerGetOne " & argRecordId
        MyDs = New DataSet

        'Get the connection string from web.config
        Try
            MyConnectionString = System.Configuration.ConfigurationSettings.AppSettings("ConnString")
        Catch MyException As Exception
            litErrMessage.Text = "ERROR:<br>Failed to get SQL Connection string" & _
        "<br>Please note down/screenshot this message and report to Administrator" & _
        "<br>Location: " & MyMsg
            Exit Function
        End Try


        'Initialise new sqlconnection               
        MyConnection = New SqlConnection
        MyConnection.ConnectionString = MyConnectionString

        Try
            MyConnection.Open()
            MyDataAdapter = New SqlDataAdapter(MySql, MyConnection)
            MyDataAdapter.Fill(MyDs, "MyPageData")
        Catch MySqlException As SqlException
            ' Errors here are appended to litErrMessage after a "<br>" rather than replacing it,
            ' so a message set just before (such as a failed reselect in OnButtonClick) stays
            ' visible.
            If MySqlException.Number = 50000 Then
                'Internally handled error
                litErrMessage.Text = litErrMessage.Text & "<br>" & MySqlException.Message
            Else
                'A SQL error
                litErrMessage.Text = litErrMessage.Text & "<br>SQL ERROR:<br>" & MySqlException.Number.ToString & _
                    "<br>" & MySqlException.Message & _
                    "<br>Please note down/screenshot this message and report to Administrator" & _
                    "<br>Location: " & MyMsg
            End If
            Exit Function
        Catch MyException As Exception
            litErrMessage.Text = litErrMessage.Text & "<br>ERROR:<br>" & MyException.Message & _
                "<br>Please note down/screenshot this message and report to Administrator" & _
                "<br>Location: " & MyMsg
            Exit Function
        Finally
            If Not MyConnection Is Nothing Then
                MyConnection.Close()
            End If
        End Try

        Try
            ' Tables returns Nothing when Fill produced no table of that name, and reading Rows
            ' from it throws; the Catch reports that case.
            MyRowCount = MyDs.Tables("MyPageData").Rows.Count
        Catch MyException As Exception
            litErrMessage.Text = litErrMessage.Text & "<br>ERROR:<br>" & MyException.Message & _
                "<br>Please note down/screenshot this message and report to Administrator" & _
                "<br>Location: " & MyMsg
            Exit Function
        End Try

        ' Exactly one row is required. Zero rows or two or more clear the form and return False,
        ' which leaves the contact grid as it was.
        If MyRowCount <> 1 Then
            litErrMessage.Text = "ERROR:<br>Unexpected contact data (" & MyRowCount & " records)" & _
                "<br>Please note down/screenshot this message and report to Administrator" & _
                "<br>Location: " & MyMsg

            CustomerId.Text = ""
            CustomerName.Text = ""
            ' SelectedIndex 0 picks each list's first item, so both lists must already hold items.
            ddlLookupSelect.SelectedIndex = 0
            ddlCategorySelect.SelectedIndex = 0           
            PostCode.Text = ""
            PhoneNo.Text = ""
            NoOfEmployees.Text = ""
            AccountBalance.Text = ""
            MailFlag.Checked = False
            litTransFlag1.Text = ""
            litTransFlag2.Text = ""
        Else

            ' There is no Try around these reads. A DBNull column makes CStr or CBool throw into
            ' the caller, and SelectionCriteriaChanged is the caller that wraps this call.
            CustomerId.Text = CStr(MyDs.Tables("MyPageData").Rows.Item(0).Item("CustomerId"))
            CustomerName.Text = CStr(MyDs.Tables("MyPageData").Rows.Item(0).Item("CustomerName"))

            ' The id is read as text so it can be matched against list item values; an empty value
            ' leaves the current selection unchanged.
            TempStr = CStr(MyDs.Tables("MyPageData").Rows.Item(0).Item("LookupId"))
            If TempStr <> "" Then
                Try
                    With ddlLookupSelect
                        .ClearSelection()
                        ' When the lookup id is not in the list, the error replaces litErrMessage
                        ' and loading continues with the remaining fields.
                        .Items.FindByValue(TempStr).Selected = True
                    End With
                Catch MyException As Exception
                    litErrMessage.Text = "ERROR: " & MyException.Message() & _
                        "<br>Please note down/screenshot this message and report to Administrator" & _
                        "<br>Location: " & MyMsg
                End Try
            End If

            TempStr = CStr(MyDs.Tables("MyPageData").Rows.Item(0).Item("CategoryId"))
            If TempStr <> "" Then
                Try
                    With ddlCategorySelect
                        .ClearSelection()
                        .Items.FindByValue(TempStr).Selected = True
                    End With
                Catch MyException As Exception
                    litErrMessage.Text = "ERROR: " & MyException.Message() & _
                        "<br>Please note down/screenshot this message and report to Administrator" & _
                        "<br>Location: " & MyMsg
                End Try
            End If

            PostCode.Text = CStr(MyDs.Tables("MyPageData").Rows.Item(0).Item("PostCode"))
            PhoneNo.Text = CStr(MyDs.Tables("MyPageData").Rows.Item(0).Item("PhoneNo"))
            NoOfEmployees.Text = CStr(MyDs.Tables("MyPageData").Rows.Item(0).Item("NoOfEmployees"))

            AccountBalance.Text = CStr(MyDs.Tables("MyPageData").Rows.Item(0).Item("AccountBalance"))

            ' The stored bit becomes the checkbox state.
            MailFlag.Checked = CBool(MyDs.Tables("MyPageData").Rows.Item(0).Item("MailFlag"))

            ' Each flag column shows its note only when true and otherwise blanks the literal.
            litTransFlag1.Text = IIf(CBool(MyDs.Tables("MyPageData").Rows.Item(0).Item("TrxFlag1")), "&nbsp;&nbsp;This is a new record", "")
            litTransFlag2.Text = IIf(CBool(MyDs.Tables("MyPageData").Rows.Item(0).Item("TrxFlag2")), "&nbsp;&nbsp;This record contains unapproved changes", "")

            ' Must run after CustomerId.Text is set, because MyGridDataGet builds its query from
            ' that literal.
            If MyGridDataGet() = False Then Exit Function

            'Everything OK
            RecordDetailGet = True
        End If

    End Function


    ''' <summary>
    ''' Fires on a postback after the selector's choice changes, and loads the chosen customer
    ''' unless a contact change is pending.
    ''' </summary>
    Protected Sub ddlSelectIdxChange(ByVal sender As Object, ByVal e As EventArgs) Handles ddlRecordSelector.SelectedIndexChanged

CheckUpdateFlag:
        ' While a grid edit or add is open, the handler stops with a message instead of replacing
        ' the contacts underneath it.
        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the Contact update before continuing!!!"
            Exit Sub
        Else
            litErrMessage.Text = ""
        End If

        If RecordDetailGet(CInt(ddlRecordSelector.SelectedItem.Value)) = False Then Exit Sub

    End Sub '--ddlSelectIdxChange


    ''' <summary>
    ''' Has no Handles clause. It stores the new filter in Session, rebuilds the customer list from
    ''' it, then loads the first matching customer, or blanks the form when there is none.
    ''' </summary>
    Protected Sub SelectionCriteriaChanged(ByVal source As Object, ByVal e As EventArgs)

CheckUpdateFlag:
        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the Contact update before continuing!!!"
            Exit Sub
        Else
            litErrMessage.Text = ""
        End If

        ' Must be stored before PopulateSelectDropDownList runs, because that method reads the
        ' filter from Session, not from the list. Keeping it in Session also carries it across
        ' redirects back to this page.
        Session("tempCategoryId") = Me.ddlCategoryFilter.SelectedItem.Value
        If PopulateSelectDropDownList() = False Then Exit Sub
        Try
            ' When the filtered list is empty, SelectedItem is Nothing and the access throws. The
            ' Catch handles that case, as well as anything thrown from RecordDetailGet, by
            ' clearing the form.
            If RecordDetailGet(CInt(ddlRecordSelector.SelectedItem.Value)) = False Then Exit Sub
        Catch
            CustomerId.Text = ""
            CustomerName.Text = ""
            ddlLookupSelect.SelectedIndex = 0
            ddlCategorySelect.SelectedIndex = 0            
            PostCode.Text = ""
            PhoneNo.Text = ""
            NoOfEmployees.Text = ""            
            AccountBalance.Text = ""
            MailFlag.Checked = False
            litTransFlag1.Text = ""
            litTransFlag2.Text = ""
            ' This replaces any message RecordDetailGet may already have written.
            litErrMessage.Text = "No records match the selection criteria..."
        End Try

    End Sub '--SelectionCriteriaChanged


    ''' <summary>
    ''' Binds dgMyGrid to spContactGetCust rows for the customer in CustomerId.Text, sorted by
    ''' litSortField. When a row is in edit mode, gDs is refilled first.
    ''' </summary>
    Private Function MyGridDataGet() As Boolean
        'Returns true if data successfully retrieved

        Dim MyConnectionString As String
        Dim MyDs As DataSet
        Dim MyDv As DataView
        Dim MyConnection As SqlConnection
        Dim MyDataAdapter As SqlDataAdapter
        Dim MySql As String
        Dim TempStr As String
        Dim MyMsg As String = gTitleText & ": MyGridDataGet()"
        Dim MyParam As SqlParameter

        MyGridDataGet = False

        'Need to populate dropdownlists here in case they are displayed in EditItemTemplate
        If dgMyGrid.EditItemIndex > -1 Then
            ' gDs does not survive between requests, so it has to be rebuilt in this request
            ' before DataBind builds an edit row.
            If dgPopulateDropDownLists() = False Then Exit Function
        End If

        MySql = "exec spContactGetCust "
        ' Same pattern as the customer query: the placeholder and the parameter are added
        ' together, and an empty CustomerId (after a failed load) runs the procedure with no
        ' argument.
        If CustomerId.Text <> "" Then
            MySql &= "@CustomerId"
        End If

        MyDs = New DataSet
        MyDv = New DataView

        'Get the connection string
        If ConnectionStringGet(MyConnectionString, litErrMessage, gTitleText) = False Then Exit Function

        'Initialise new sqlconnection               
        MyConnection = New SqlConnection
        MyConnection.ConnectionString = MyConnectionString

        Try
            MyConnection.Open()

            MyDataAdapter = New SqlDataAdapter(MySql, MyConnection)
            If CustomerId.Text <> "" Then
                ' The customer id is passed as VarChar 50 text.
                MyParam = New SqlParameter("@CustomerId", SqlDbType.VarChar, 50)
                MyParam.Value = CustomerId.Text
                MyDataAdapter.SelectCommand.Parameters.Add(MyParam)
            End If
            MyDataAdapter.Fill(MyDs, "dsMyData")

        Catch MySqlException As SqlException
            If MySqlException.Number >= 50000 Then
                'Internally handled error
                litErrMessage.Text = MySqlException.Message
            Else
                'A SQL error
                litErrMessage.Text = "SQL ERROR: " & MySqlException.Number.ToString & _
                    "<br>" & MySqlException.Message & _
                    "<br>Please note down/screenshot this message and report to Administrator" & _
                    "<br>Location: " & MyMsg
            End If
            ' This Try has no Finally, so each Catch closes the connection itself before leaving.
            MyConnection.Close()
            Exit Function
        Catch MyException As Exception
            litErrMessage.Text = "ERROR: " & MyException.Message() & _
                "<br>Please note down/screenshot this message and report to Administrator" & _
                "<br>Location: " & MyMsg
            MyConnection.Close()
            Exit Function
        End Try

        Try
            ' Throws when Fill produced no "dsMyData" table. The page index is then reset to 0 so
            ' a later bind does not start on a page that may not exist.
            MyDv = MyDs.Tables("dsMyData").DefaultView
        Catch MyException As Exception
            litErrMessage.Text = "ERROR: " & MyException.Message() & _
                "<br>Please note down/screenshot this message and report to Administrator" & _
                "<br>Location: " & MyMsg
            dgMyGrid.CurrentPageIndex = 0
            Exit Function
        Finally
            If Not MyConnection Is Nothing Then
                MyConnection.Close()
            End If
        End Try


        TempStr = litSortField.Text
        If TempStr <> "" Then
            ' The DataView is sorted before binding, so a sort chosen in dgMyGrid_SortCommand
            ' still applies after paging, edits and deletes.
            MyDv.Sort = TempStr
        End If

        dgMyGrid.DataSource = MyDv
        dgMyGrid.DataBind()

        'Everything OK
        MyGridDataGet = True

    End Function


    ''' <summary>
    ''' Stores the clicked column's SortExpression and rebinds; MyGridDataGet applies it.
    ''' </summary>
    Protected Sub dgMyGrid_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles dgMyGrid.SortCommand

        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the update before continuing!!!"
            Exit Sub
        Else
            litErrMessage.Text = ""
        End If

        litSortField.Text = e.SortExpression

        dgMyGrid.CurrentPageIndex = 0 'Go to first page (in case sorting reduces total page count!!!)

        If MyGridDataGet() = False Then Exit Sub

    End Sub


    ''' <summary>
    ''' Locks the page by setting litUpdateFlag and opens the clicked row in edit mode. Because
    ''' EditItemIndex is now above -1, MyGridDataGet fills gDs before binding.
    ''' </summary>
    Protected Sub dgMyGrid_Edit(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.EditCommand

        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the update before continuing!!!"
            Exit Sub
        Else
            litUpdateFlag.Text = "Y"
            litErrMessage.Text = ""
        End If

        ' ItemIndex is the row's position on the current page, which is the same index DataKeys
        ' uses later in Update.
        dgMyGrid.EditItemIndex = E.Item.ItemIndex 'Select the required edititemindex
        If MyGridDataGet() = False Then Exit Sub

    End Sub


    ''' <summary>
    ''' Runs once per row during DataBind. Only plain and alternating data rows are handled here, so
    ''' header, footer and edit rows are untouched.
    ''' </summary>
    Protected Sub dgMyGrid_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles dgMyGrid.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim MyButton As ImageButton
            ' Every data row has to contain butDelete in its first cell. FindControl returns
            ' Nothing otherwise, and the next line would throw.
            MyButton = e.Item.Cells(0).FindControl("butDelete")
            ' Prepending "return" lets the client-side confirm result cancel the delete postback
            ' when it is false.
            MyButton.Attributes.Add("onclick", "return getconfirm();")

            ' Both row types use the same hover colours, but mouse-out restores each type's own
            ' background: #EEEEEE for plain rows and Gainsboro for alternating rows.
            If e.Item.ItemType = ListItemType.Item Then
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='#dcdcea';this.style.color='mediumblue'")
                e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='#EEEEEE';this.style.color='navy'")
            Else
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='#dcdcea';this.style.color='mediumblue'")
                e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='Gainsboro';this.style.color='navy'")

            End If

        End If

    End Sub


    ''' <summary>
    ''' Deletes the clicked contact through spContactDel and rebinds. Errors are shown, but the grid
    ''' is reloaded either way.
    ''' </summary>
    Protected Sub dgMyGrid_Delete(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.DeleteCommand

        Dim MyMsg As String = gTitleText & ":dgMyGrid_Delete()"
        Dim MyConnectionString As String
        Dim MyConnection As SqlConnection
        Dim MyCmd As New SqlCommand()
        Dim MySql As String
        Dim MyParam As SqlParameter

        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the update before continuing!!!"
            Exit Sub
        Else
            litErrMessage.Text = "" 'blank message label
        End If

        'Get the connection string
        If ConnectionStringGet(MyConnectionString, litErrMessage, gTitleText) = False Then Exit Sub

        'Initialise new sqlconnection               
        MyConnection = New SqlConnection
        MyConnection.ConnectionString = MyConnectionString

        ' Replaces the command created in the declaration, so this one is the command that is set
        ' up and checked in Finally.
        MyCmd = New SqlCommand()

        MySql = "spContactDel" 'Stored proc name
        Try
            'set up SqlCommand
            MyConnection.Open()
            MyCmd.Connection = MyConnection
            MyCmd.CommandText = MySql
            MyCmd.CommandType = CommandType.StoredProcedure

            'add parameter to SqlCommand
            MyParam = New SqlParameter("@ContactId", SqlDbType.Int)
            'Add the value for the above parameter (taken from the datagrid datakey value)
            MyParam.Value = dgMyGrid.DataKeys.Item(E.Item.ItemIndex)
            ' DataKeys is indexed by the row's position on the current page, so the value is the
            ' key of the clicked contact.
            MyCmd.Parameters.Add(MyParam)

            MyCmd.ExecuteNonQuery()
        Catch MySqlException As SqlException
            If MySqlException.Number = 50000 Then
                'Internally handled error
                litErrMessage.Text = MySqlException.Message
            Else
                'A SQL error
                litErrMessage.Text = "SQL ERROR: " & MySqlException.Number.ToString & _
                    "<br>" & MySqlException.Message & _
                    "<br>Please note down/screenshot this message and report to Administrator" & _
                    "<br>Location: " & MyMsg
            End If
        Catch MyException As Exception
            litErrMessage.Text = "ERROR: " & MyException.Message & _
                "<br>Please note down/screenshot this message and report to Administrator" & _
                "<br>Location: " & MyMsg
        Finally
            If Not MyCmd.Connection Is Nothing Then
                MyCmd.Connection.Close()
            End If
            If Not MyConnection Is Nothing Then
                MyConnection.Close()
            End If
        End Try

        'Check that there are still records on this page (if not, go back to the first page):
        If dgMyGrid.CurrentPageIndex > dgMyGrid.PageCount - 1 Then
            dgMyGrid.CurrentPageIndex = 0
        End If

        'Reload grid data
        If MyGridDataGet() = False Then Exit Sub

    End Sub


    ''' <summary>
    ''' Saves the row currently in edit mode through spContactSet. It does not check litUpdateFlag,
    ''' because it is the action that completes the pending edit.
    ''' </summary>
    Protected Sub dgMyGrid_Update(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.UpdateCommand

        litErrMessage.Text = "" 'blank message label

        Dim MyMsg As String = gTitleText & ":dgMyGrid_Update()"
        Dim MyConnectionString As String
        Dim MyConnection As SqlConnection
        Dim MyCmd As SqlCommand
        Dim MySql As String
        Dim MyParam As SqlParameter
        Dim MyDdlControl As DropDownList
        Dim MyTbxControl As TextBox

        'Get the connection string
        If ConnectionStringGet(MyConnectionString, litErrMessage, gTitleText) = False Then Exit Sub

        'Initialise new sqlconnection               
        MyConnection = New SqlConnection
        MyConnection.ConnectionString = MyConnectionString

        MyCmd = New SqlCommand()
        MySql = "spContactSet" 'Stored proc name
        Try
            MyConnection.Open()
            MyCmd.Connection = MyConnection
            MyCmd.CommandText = MySql
            MyCmd.CommandType = CommandType.StoredProcedure

            'Add parameters to collection
            'Parameters are listed in SQL order
            MyParam = New SqlParameter("@ContactId", SqlDbType.Int)
            ' Uses the same DataKeys lookup as Delete to find the contact being saved.
            MyParam.Value = dgMyGrid.DataKeys.Item(E.Item.ItemIndex)
            MyCmd.Parameters.Add(MyParam)

            MyParam = New SqlParameter("@CustomerId", SqlDbType.Int)
            ' The contact is written against the customer currently loaded; CInt on empty text
            ' throws and is caught below.
            MyParam.Value = CInt(CustomerId.Text)
            MyCmd.Parameters.Add(MyParam)

            MyParam = New SqlParameter("@ContactName", SqlDbType.VarChar, 100)
            ' The edit row's controls are located by ID, so the edit template must define
            ' edit_ContactName, edit_Lookup and edit_PhoneNo.
            MyTbxControl = E.Item.FindControl("edit_ContactName")
            MyParam.Value = MyTbxControl.Text
            MyCmd.Parameters.Add(MyParam)

            MyParam = New SqlParameter("@LookupId", SqlDbType.Int)
            MyDdlControl = E.Item.FindControl("edit_Lookup")
            MyParam.Value = MyDdlControl.SelectedItem.Value
            MyCmd.Parameters.Add(MyParam)

            MyParam = New SqlParameter("@PhoneNo", SqlDbType.VarChar, 50)
            MyTbxControl = E.Item.FindControl("edit_PhoneNo")
            MyParam.Value = MyTbxControl.Text
            MyCmd.Parameters.Add(MyParam)

            MyCmd.ExecuteNonQuery()
        Catch MySqlException As SqlException
            If MySqlException.Number = 50000 Then
                'Internally handled error
                litErrMessage.Text = MySqlException.Message
            Else
                'A SQL error
                litErrMessage.Text = "SQL ERROR: " & MySqlException.Number.ToString & _
                    "<br>" & MySqlException.Message & _
                    "<br>Please note down/screenshot this message and report to Administrator" & _
                    "<br>Location: " & MyMsg
            End If
            Exit Sub
        Catch MyException As Exception
            litErrMessage.Text = "ERROR: " & MyException.Message & _
                "<br>Please note down/screenshot this message and report to Administrator" & _
                "<br>Location: " & MyMsg
            Exit Sub
        Finally
            If Not MyCmd.Connection Is Nothing Then
                MyCmd.Connection.Close()
            End If
            If Not MyConnection Is Nothing Then
                MyConnection.Close()
            End If
        End Try

        ' The flag is cleared and edit mode left only after a successful save. On failure the row
        ' stays open, so the user can correct it or cancel.
        litUpdateFlag.Text = "N"
        dgMyGrid.EditItemIndex = -1
        If MyGridDataGet() = False Then Exit Sub

    End Sub


    ''' <summary>
    ''' Clears the lock and leaves edit mode; rebinding discards whatever was typed into the row.
    ''' </summary>
    Protected Sub dgMyGrid_Cancel(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.CancelCommand

        litErrMessage.Text = "" 'blank message label
        litUpdateFlag.Text = "N"

        dgMyGrid.EditItemIndex = -1 'Leave edit mode
        If MyGridDataGet() = False Then Exit Sub

    End Sub


    ''' <summary>
    ''' Handles the add-row commands "AddEdit", "AddSave" and "AddCancel". Any other command name is
    ''' reported as an error.
    ''' </summary>
    Private Sub dgMyGrid_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgMyGrid.ItemCommand

        Dim MyMsg As String = gTitleText & ":dgMyGrid_ItemCommand()"
        Dim MyButton As ImageButton
        Dim MyTbxControl As TextBox
        Dim MyDdlControl As DropDownList
        Dim MyConnectionString As String
        Dim MyConnection As SqlConnection
        Dim MyCmd As SqlCommand
        Dim MySql As String
        Dim MyParam As SqlParameter

        litErrMessage.Text = "" 'blank message label
        Select Case e.CommandName
            ' Reveals the add inputs and the save and cancel buttons in the row that raised the
            ' command, and hides the add button. The flag is set first, so other actions are
            ' blocked until the add is saved or cancelled.
            Case "AddEdit"
                If litUpdateFlag.Text = "Y" Then
                    litErrMessage.Text = "Please save or cancel the update before continuing!!!"
                    Exit Sub
                Else
                    litUpdateFlag.Text = "Y"
                    MyButton = e.Item.FindControl("butAdd")
                    MyButton.Visible = False
                    MyButton = e.Item.FindControl("butAddSave")
                    MyButton.Visible = True
                    MyButton = e.Item.FindControl("butAddCancel")
                    MyButton.Visible = True

                    MyTbxControl = e.Item.FindControl("add_ContactName")
                    MyTbxControl.Visible = True

                    ' gDs is empty in a new request, so it is filled here before add_Lookup is
                    ' bound to its "LookupDataTable".
                    If dgPopulateDropDownLists() = False Then Exit Sub
                    MyDdlControl = e.Item.FindControl("add_Lookup")
                    MyDdlControl.DataSource = gDs.Tables("LookupDataTable").DefaultView
                    MyDdlControl.DataBind()
                    MyDdlControl.Visible = True

                    MyTbxControl = e.Item.FindControl("add_PhoneNo")
                    MyTbxControl.Visible = True
                End If

            Case "AddCancel"
                ' Rebinding rebuilds the grid rows, which drops the add-mode visibility set in
                ' AddEdit.
                litUpdateFlag.Text = "N"
                dgMyGrid.EditItemIndex = -1
                If MyGridDataGet() = False Then Exit Sub

            Case "AddSave"
                'Get the connection string
                If ConnectionStringGet(MyConnectionString, litErrMessage, gTitleText) = False Then Exit Sub

                'Initialise new sqlconnection               
                MyConnection = New SqlConnection
                MyConnection.ConnectionString = MyConnectionString

                MyCmd = New SqlCommand()

                MySql = "spContactAdd" 'Stored proc name
                Try
                    'set up SqlCommand
                    MyConnection.Open()
                    MyCmd.Connection = MyConnection
                    MyCmd.CommandText = MySql
                    MyCmd.CommandType = CommandType.StoredProcedure

                    'Add parameters to collection
                    'Parameters are listed in SQL order

                    MyParam = New SqlParameter("@CustomerId", SqlDbType.Int)
                    ' The new contact belongs to the customer currently loaded in CustomerId.
                    MyParam.Value = CInt(CustomerId.Text)
                    MyCmd.Parameters.Add(MyParam)

                    MyParam = New SqlParameter("@ContactName", SqlDbType.VarChar, 100)
                    MyTbxControl = e.Item.FindControl("add_ContactName")
                    MyParam.Value = MyTbxControl.Text
                    MyCmd.Parameters.Add(MyParam)

                    MyParam = New SqlParameter("@LookupId", SqlDbType.Int)
                    MyDdlControl = e.Item.FindControl("add_Lookup")
                    ' add_Lookup was bound during AddEdit, and its selection is read here on the
                    ' following postback.
                    MyParam.Value = MyDdlControl.SelectedItem.Value
                    MyCmd.Parameters.Add(MyParam)

                    MyParam = New SqlParameter("@PhoneNo", SqlDbType.VarChar, 50)
                    MyTbxControl = e.Item.FindControl("add_PhoneNo")
                    MyParam.Value = MyTbxControl.Text
                    MyCmd.Parameters.Add(MyParam)

                    MyCmd.ExecuteNonQuery()
                Catch MySqlException As SqlException
                    If MySqlException.Number = 50000 Then
                        'Internally handled error
                        litErrMessage.Text = MySqlException.Message
                    Else
                        'A SQL error
                        litErrMessage.Text = "SQL ERROR: " & MySqlException.Number.ToString & _
                            "<br>" & MySqlException.Message & _
                            "<br>Please note down/screenshot this message and report to Administrator" & _
                            "<br>Location: " & MyMsg
                    End If
                    Exit Sub
                Catch MyException As Exception
                    litErrMessage.Text = "ERROR: " & MyException.Message & _
                        "<br>Please note down/screenshot this message and report to Administrator" & _
                        "<br>Location: " & MyMsg
                    Exit Sub
                Finally
                    If Not MyCmd.Connection Is Nothing Then
                        MyCmd.Connection.Close()
                    End If
                    If Not MyConnection Is Nothing Then
                        MyConnection.Close()
                    End If
                End Try

                ' The lock is cleared and the grid rebound only after the insert succeeds; on
                ' failure the add inputs stay visible for correction.
                litUpdateFlag.Text = "N"
                dgMyGrid.EditItemIndex = -1
                If MyGridDataGet() = False Then Exit Sub

            Case Else
                litErrMessage.Text = "ERROR: Unexpected Command Name " & e.CommandName & _
                    "<br>Please note down/screenshot this message and report to Administrator" & _
                    "<br>Location: " & MyMsg
        End Select

    End Sub


    ''' <summary>
    ''' Returns the position of the first row in gDs "LookupDataTable" whose LookupDescrip equals
    ''' the argument. With rows "A", "B", "C", the argument "B" gives 1. An argument that is not
    ''' found gives the row count (3 here), and an exception leaves the default result of 0.
    ''' </summary>
    Protected Function GetLookupDataIndex(ByVal argLookupDescription As String) As Integer

        litErrMessage.Text = ""

        Dim MyMsg As String = gTitleText & ": GetLookupDataIndex()"
        Dim MyLookupDr As DataRow
        Dim MyCount As Integer = 0

        Try
            ' The scan needs gDs to have been filled by dgPopulateDropDownLists earlier in the
            ' same request.
            For Each MyLookupDr In gDs.Tables("LookupDataTable").Rows
                If MyLookupDr("LookupDescrip") = argLookupDescription Then Exit For
                MyCount += 1
            Next
        Catch MyException As Exception
            litErrMessage.Text = "ERROR: " & MyException.Message() & _
            "<br>Please note down/screenshot this message and report to Administrator" & _
            "<br>Location: " & MyMsg
            Exit Function
        End Try

        GetLookupDataIndex = MyCount
    End Function


    ''' <summary>
    ''' Replaces gDs with a new DataSet holding only spLookupGetAll's rows in "LookupDataTable".
    ''' This feeds the grid's edit and add drop-downs and GetLookupDataIndex.
    ''' </summary>
    Private Function dgPopulateDropDownLists() As Boolean
        'Returns true if data successfully populated

        Dim MyConnectionString As String
        Dim MyConnection As SqlConnection
        Dim MyDataAdapter As SqlDataAdapter
        Dim MySql As String
        Dim MyMsg As String = gTitleText & ": dgPopulateDropDownLists()"

        dgPopulateDropDownLists = False

        ' gDs is replaced before anything can fail. After a failure it is an empty DataSet, and
        ' Tables("LookupDataTable") returns Nothing.
        gDs = New DataSet
        'Get the connection string
        If ConnectionStringGet(MyConnectionString, litErrMessage, gTitleText) = False Then Exit Function

        'Initialise new sqlconnection               
        MyConnection = New SqlConnection
        MyConnection.ConnectionString = MyConnectionString


        'Open SQL connection
        Try
            MyConnection.Open()

            'Populating DataSet: Lookup table
            MySql = "exec spLookupGetAll" 'Stored proc name
            MyDataAdapter = New SqlDataAdapter(MySql, MyConnection)
            MyDataAdapter.Fill(gDs, "LookupDataTable")
        Catch MySqlException As SqlException
            If MySqlException.Number >= 50000 Then
                'Internally handled error
                litErrMessage.Text = MySqlException.Message
            Else
                'A SQL error
                litErrMessage.Text = "SQL ERROR: " & MySqlException.Number.ToString & _
                    "<br>" & MySqlException.Message & _
                    "<br>Please note down/screenshot this message and report to Administrator" & _
                    "<br>Location: " & MyMsg
            End If
            Exit Function
        Catch MyException As Exception
            litErrMessage.Text = "ERROR: " & MyException.Message & _
                "<br>Please note down/screenshot this message and report to Administrator" & _
                "<br>Location: " & MyMsg
            Exit Function
        Finally
            If Not MyConnection Is Nothing Then
                MyConnection.Close()
            End If
        End Try

        'Everything OK
        dgPopulateDropDownLists = True

    End Function


End Class
