Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports DBauer.Web.UI.WebControls

''' <summary>
''' Code-behind for the Add Customer page. On the first request it fills the lookup and category
''' lists and may preselect a category from session. Buttons then save the form through
''' spCustomerAdd, clear it, or go back to the customer page.
''' </summary>
Public Class CustomerAdd
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Public so the page's title element can be set from LiteralsSet.
    ''' </summary>
    Public title As HtmlGenericControl

    Protected WithEvents CustomerId As System.Web.UI.WebControls.Literal
    Protected WithEvents CustomerName As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlLookupSelect As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlCategorySelect As System.Web.UI.WebControls.DropDownList
    Protected WithEvents PostCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents PhoneNo As System.Web.UI.WebControls.TextBox
    Protected WithEvents NoOfEmployees As System.Web.UI.WebControls.TextBox
    Protected WithEvents MailFlag As System.Web.UI.WebControls.CheckBox
    Protected WithEvents litPageName As System.Web.UI.WebControls.Literal
    Protected WithEvents litLoadedAt As System.Web.UI.WebControls.Literal
    Protected WithEvents MyBottomNav As ucBottomNav
    Protected WithEvents MyMenu As ucMenu

    'TOP/BOTTOM
    Protected WithEvents hlBranchInfo0 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents litBranchInfo1 As System.Web.UI.WebControls.Literal
    Protected WithEvents hlBranchInfo1 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents litBranchInfo2 As System.Web.UI.WebControls.Literal
    Protected WithEvents hlBranchInfo2 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents litErrMessage As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' A value of "Y" blocks every button in OnButtonClick, including Cancel and Return, until that
    ''' contact update is saved or cancelled.
    ''' </summary>
    Protected WithEvents litUpdateFlag As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Holds "0" or "1" as text. OnButtonClick sets "1" only after a save succeeds.
    ''' </summary>
    Protected WithEvents txbSavedFlag As System.Web.UI.WebControls.TextBox


    ' Code for this Module
    ' =========================================================
    '
    Private gTitleText As String = "Add Customer Data"

    ''' <summary>
    ''' Runs on every request. It stops early if SecurityValidate returns False. The breadcrumb and
    ''' title are set on each request, but list filling and preselection happen only on the first
    ''' one.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim routine As String = gTitleText + ": Page_Load()"
        Dim tErr As Exception

        ' Security Validate - On Load
        If Not SecurityValidate() Then Exit Sub

        LiteralsSet()

        If Not Page.IsPostBack Then
            ' On postback the lists get their items and selection back from view state, so
            ' refilling them here would wipe the user's choice. If filling fails, the method exits
            ' and the error text is already in litErrMessage.
            If Not PopulateDropDownLists() Then Exit Sub

            ' SET DROPDOWN VALUES - FROM SESSION
            ' ==================================
            If Session("tempCategoryId") > 0 Then
                ' This runs only when the session value is above zero; a missing value compares as
                ' not greater than zero. If no item has that value, FindByValue returns Nothing
                ' and setting Selected throws. The Catch turns that into a message instead of a
                ' page failure.
                Try
                    With ddlCategorySelect
                        ' A DropDownList may have only one selected item, so the default selection
                        ' is cleared before the session value is marked.
                        .ClearSelection()
                        .Items.FindByValue(Session("tempCategoryId")).Selected = True
                    End With
                Catch tErr
                    litErrMessage.Text = "ERROR: " + tErr.Message + "<br>" + _
                        "Please note down/screenshot this message and report to Administrator<br>" + _
                        "Location: " + routine
                End Try
            End If

        End If

    End Sub

    ' Page Sub-Routines
    ' =========================================================
    Private Function SecurityValidate() As Boolean
        Dim bReturn As Boolean = False

        bReturn = True

        Return bReturn
    End Function

    ''' <summary>
    ''' Sets the page title and builds the breadcrumb Main Menu &gt; Customer &gt; Add New, with
    ''' "&amp;nbsp;&gt;&amp;nbsp;" separators between the links.
    ''' </summary>
    Private Sub LiteralsSet()
        title.InnerText = gTitleText
        litPageName.Text = gTitleText

        ' TOP Menu
        hlBranchInfo0.NavigateUrl = "Main.aspx"
        hlBranchInfo0.Text = "Main Menu"
        litBranchInfo1.Text = "&nbsp;>&nbsp;"
        hlBranchInfo1.NavigateUrl = "Customer.aspx"
        hlBranchInfo1.Text = "Customer"
        litBranchInfo2.Text = "&nbsp;>&nbsp;"
        hlBranchInfo2.NavigateUrl = "CustomerAdd.aspx"
        hlBranchInfo2.Text = "Add New"

    End Sub

    ''' <summary>
    ''' Shared handler for the page's buttons. It branches on the sender's CommandArgument: "101"
    ''' saves, "102" clears, "103" returns. The argument is read late-bound, so the sender must
    ''' expose CommandArgument, as a Button does.
    ''' </summary>
    Protected Sub OnButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim argument As String
        Dim routine As String = gTitleText + ": OnButtonClick()"

        ' CANNOT CONTINUE IF CONTACT DETAIL UPDATE ACTIVATED
        ' ==================================================
        If litUpdateFlag.Text = "Y" Then
            ' The earlier error text is kept here, since the clear below is skipped.
            litErrMessage.Text = "Please save or cancel the Contact update before continuing!!!"
            Exit Sub
        End If

        ' CLEAR ERROR MESSAGE - FOR NEXT MESSAGE - IF ANY
        ' ===============================================
        litErrMessage.Text = ""

        ' PROCESS BUTTON/OR CONTROL ACTION
        ' ================================
        argument = sender.CommandArgument

        Select Case argument

            Case "101"      ' SAVE: Add TO DATABASE: Stored Procedure
                Dim cmdSP As New SqlCommand
                Dim connString As String
                Try
                    ' A failure reading configuration is reported here, and the form is left
                    ' exactly as entered.
                    connString = ConfigurationSettings.AppSettings("ConnString")

                Catch tErr As Exception
                    litErrMessage.Text = "ERROR: Failed to get SQL Connection string<br>" + _
                        "Please note down/screenshot this message and report to Administrator<br>" + _
                        "Location: OnButtonClick()"
                    Exit Sub
                End Try
                Dim connSP As New SqlConnection
                connSP.ConnectionString = connString
                Try
                    connSP.Open()
                    ' The command is bound only after Open succeeds, so its Connection stays
                    ' Nothing if Open throws.
                    cmdSP.Connection = connSP
                    cmdSP.CommandText = "spCustomerAdd"
                    cmdSP.CommandType = CommandType.StoredProcedure

                    ' STORED PROCEDURE: SPECIFY INPUT PARAMETER VALUES
                    ' =========================================
                    Dim prmCustomerName As New SqlParameter("@CustomerName", SqlDbType.VarChar, 100)
                    ' These parameter names and types must match what spCustomerAdd declares.
                    Dim prmLookupId As New SqlParameter("@LookupId", SqlDbType.Int)
                    Dim prmCategoryId As New SqlParameter("@CategoryId", SqlDbType.Int)
                    Dim prmPostCode As New SqlParameter("@PostCode", SqlDbType.VarChar, 15)
                    Dim prmPhoneNo As New SqlParameter("@PhoneNo", SqlDbType.VarChar, 15)
                    Dim prmNoOfEmployees As New SqlParameter("@NoOfEmployees", SqlDbType.Int)
                    Dim prmAccountBalance As New SqlParameter("@AccountBalance", SqlDbType.Money)
                    Dim prmMailFlag As New SqlParameter("@MailFlag", SqlDbType.Bit)

                    prmCustomerName.Value = CustomerName.Text
                    ' List values and NoOfEmployees.Text are strings given to Int parameters. They
                    ' are converted when the command runs, so empty or non-numeric employee text
                    ' throws there and the general Catch reports it.
                    prmLookupId.Value = ddlLookupSelect.SelectedItem.Value
                    prmCategoryId.Value = ddlCategorySelect.SelectedItem.Value
                    prmPostCode.Value = PostCode.Text
                    prmPhoneNo.Value = PhoneNo.Text
                    prmNoOfEmployees.Value = NoOfEmployees.Text
                    ' The form has no balance field, so every new customer is stored with a
                    ' balance of zero.
                    prmAccountBalance.Value = 0.0
                    If MailFlag.Checked Then        ' 1 - TRUE
                        ' The checkbox becomes 1 or 0 for the Bit parameter.
                        prmMailFlag.Value = 1
                    Else                            ' 0 - FALSE
                        prmMailFlag.Value = 0
                    End If
                    cmdSP.Parameters.Add(prmCustomerName)
                    cmdSP.Parameters.Add(prmLookupId)
                    cmdSP.Parameters.Add(prmCategoryId)
                    cmdSP.Parameters.Add(prmPostCode)
                    cmdSP.Parameters.Add(prmPhoneNo)
                    cmdSP.Parameters.Add(prmNoOfEmployees)
                    cmdSP.Parameters.Add(prmAccountBalance)
                    cmdSP.Parameters.Add(prmMailFlag)

                    ' EXECUTE STORED PROCEDURE
                    ' ========================
                    cmdSP.ExecuteNonQuery()

                Catch excpSQL As SqlException
                    ' SQL Server gives number 50000 to errors raised with RAISERROR from a message
                    ' string. That text is shown as is, without the report-to-administrator
                    ' wording.
                    If excpSQL.Number = 50000 Then
                        litErrMessage.Text = excpSQL.Message
                    Else
                        litErrMessage.Text = "SQL ERROR: " + excpSQL.Number.ToString() + "<br>" + _
                            excpSQL.Message + "<br>" + _
                            "Please note down/screenshot this message and report to Administrator<br>" + _
                            "Location: OnButtonClick()"
                    End If
                    Exit Sub

                Catch tErr As Exception
                    litErrMessage.Text = "ERROR: " + tErr.Message + "<br>" + _
                        "Please note down/screenshot this message and report to Administrator<br>" + _
                        "Location: OnButtonClick()"
                    Exit Sub

                Finally
                    ' Ensure to set Saved Flag SEPARATELY
                    ' as Customer could be reloaded without being saved first
                    txbSavedFlag.Text = 0
                    ' Finally runs on every path, including the Exit Sub in each Catch. So a
                    ' failed save always leaves txbSavedFlag at "0", and only the success path
                    ' goes on to set "1". Both Close calls act on the same connection, and closing
                    ' an already closed connection has no effect.
                    If Not (cmdSP.Connection Is Nothing) Then cmdSP.Connection.Close()
                    If Not (connSP Is Nothing) Then connSP.Close()
                End Try

                '  TOGGLE SAVED FLAG - SO DISPLAY IS AFFECTED
                txbSavedFlag.Text = 1

                ' CLEAR SCREEN, ETC
                CustomerId.Text = ""
                ' This clearing is reached only after a successful save, so the next customer
                ' starts blank. Setting SelectedIndex to 0 needs each list to hold at least one
                ' item. NoOfEmployees goes back to "0" rather than empty, so an untouched field
                ' still converts to Int on the next save.
                CustomerName.Text = ""
                ddlLookupSelect.SelectedIndex = 0
                ddlCategorySelect.SelectedIndex = 0
                PostCode.Text = ""
                PhoneNo.Text = ""
                NoOfEmployees.Text = "0"
                MailFlag.Checked = False

            ' Clears the same fields as after a save, but makes no database call and leaves
            ' txbSavedFlag unchanged.
            Case "102"      ' CANCEL - clear the screen
                ' CLEAR SCREEN, ETC
                CustomerId.Text = ""
                CustomerName.Text = ""
                ddlLookupSelect.SelectedIndex = 0
                ddlCategorySelect.SelectedIndex = 0
                PostCode.Text = ""
                PhoneNo.Text = ""
                NoOfEmployees.Text = "0"
                MailFlag.Checked = False

            ' Response.Redirect ends processing of this request, so nothing after it runs.
            Case "103"      ' RETURN to Customer
                ' Return to Customer Menu
                Response.Redirect("Customer.aspx")

            ' Reached by any CommandArgument without its own Case, for example a button added to
            ' the page with a new argument.
            Case Else
                litErrMessage.Text = "ERROR: Unexpected button argument: " + argument + "<br>" + _
                    "Please note down/screenshot this message and report to Administrator<br>" + _
                    "Location: " + routine

        End Select
    End Sub

    ''' <summary>
    ''' Returns True only when both lists have been bound. Every failure path leaves by Exit
    ''' Function, which returns the function's default of False. Page_Load then stops before the
    ''' session preselection.
    ''' </summary>
    Private Function PopulateDropDownLists() As Boolean
        Dim bReturn As Boolean = False
        Dim routine As String = gTitleText + ": PopulateDropDownLists()"
        Dim connString As String
        Dim dsTables As New DataSet
        Dim strLupSelect As String

        ' Get SQL Connection String
        ' =========================
        If Not vbGeneral.ConnectionStringGet(connString, litErrMessage, gTitleText) Then
            ' Leaving here returns False, and neither list is bound.
            Exit Function
        End If

        ' BUILD LOOKUP DROP DOWN LIST
        ' ===========================
        Dim conn As New SqlConnection
        conn.ConnectionString = connString

        Try
            ' One connection is opened once and shared by both adapters. Fill leaves an already
            ' open connection open, so both stored procedures run on it, and Finally closes it.
            conn.Open()

            ' CREATE Table - Lookup
            strLupSelect = "exec spLookupGetAll"
            Dim daLookup As New SqlDataAdapter(strLupSelect, conn)
            ' Each result set goes into its own named table in dsTables. Each list binds to its
            ' table's DefaultView.
            daLookup.Fill(dsTables, "LookupDataTable1")
            ddlLookupSelect.DataSource = dsTables.Tables("LookupDataTable1").DefaultView
            ddlLookupSelect.DataBind()

            ' CREATE Table - CategoriesLookup
            strLupSelect = "exec spCategoryGetIds"
            Dim daCategory As New SqlDataAdapter(strLupSelect, conn)
            daCategory.Fill(dsTables, "LookupDataTable2")
            ddlCategorySelect.DataSource = dsTables.Tables("LookupDataTable2").DefaultView
            ddlCategorySelect.DataBind()

        Catch excpSQL As SqlException
            ' Unlike the save handler, which checks only for 50000, any number of 50000 or above
            ' shows the server's message text as is.
            If excpSQL.Number >= 50000 Then
                litErrMessage.Text = excpSQL.Message
            Else
                litErrMessage.Text = "SQL ERROR: " + excpSQL.Number.ToString() + "<br>" + _
                    excpSQL.Message + "<br>" + _
                    "Please note down/screenshot this message and report to Administrator<br>" + _
                    "Location: " + routine
            End If
            Exit Function

        Catch tErr As Exception
            litErrMessage.Text = "ERROR: " + tErr.Message + "<br>" + _
                "Please note down/screenshot this message and report to Administrator<br>" + _
                "Location: " + routine
            Exit Function

        Finally
            ' Runs on success and on each Exit Function in the Catch blocks, so the connection is
            ' closed whether or not the lists were filled.
            If Not (conn Is Nothing) Then conn.Close()
        End Try

        bReturn = True
        Return bReturn

    End Function

End Class
