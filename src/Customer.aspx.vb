Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Customer
    Inherits System.Web.UI.Page

    Public title As System.Web.UI.HtmlControls.HtmlGenericControl

    Private gTitleText As String = "View Customer Data"

#Region "Page buttons/links/dropdowns/checkboxes..." 'OBJECTS ON THE PAGE
    'Grid
    Protected WithEvents hgMyGrid As DBauer.Web.UI.WebControls.HierarGrid
    'Pager Buttons
    Protected WithEvents FirstButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents PrevButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents NextButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents LastButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents EditButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents NewButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ExcelButton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents litRecordData As System.Web.UI.WebControls.Literal
    Protected WithEvents litPageData As System.Web.UI.WebControls.Literal
    'Dropdown lists at the right side of pager buttons
    Protected WithEvents ddlPageSize As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlCategoryFilter As System.Web.UI.WebControls.DropDownList
    'Checkboxes
    Protected WithEvents ckbLocation As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ckbFinancial As System.Web.UI.WebControls.CheckBox
    'Literals
    Protected WithEvents litPageName As System.Web.UI.WebControls.Literal
    Protected WithEvents litLoadedAt As System.Web.UI.WebControls.Literal
    'User controls
    Protected WithEvents MyBottomNav As ucBottomNav
    Protected WithEvents MyMenu As ucMenu
    'Links for Branch Info
    Protected WithEvents hlBranchInfo0 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents litBranchInfo1 As System.Web.UI.WebControls.Literal
    Protected WithEvents hlBranchInfo1 As System.Web.UI.WebControls.HyperLink
    'Page messages
    Protected WithEvents litErrMessage As System.Web.UI.WebControls.Literal
    'Literal to hold what field result set is sorted by
    Protected WithEvents litSortField As System.Web.UI.WebControls.Literal
#End Region

    ''' <summary>
    ''' The security check and literals run on every request. Data is loaded here only on the first
    ''' request, and postbacks rebind in their own event handlers.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'PAGE-UNIQUE CODE BELOW---------------------------------------------------------

        Dim strMethodName As String
        strMethodName = gTitleText & ":Page_Load()"

        'Security check
        If SecurityValidate() = False Then
            Exit Sub
        End If

        'Set screen items (Literals)
        LiteralsSet()

        'The rest of the code only executes on the initial load of the page
        If IsPostBack = False Then
            Try
                'Put user code to initialize the page here
                'populate dropdown lists on the screen
                If PopulateDropDownLists() = False Then
                    Exit Sub
                End If

                'Read parameters passed from the previous screen
                If Session("tempCategoryId") > 0 Then
                    ddlCategoryFilter.ClearSelection()
                    ddlCategoryFilter.Items.FindByValue(CType(Session("tempCategoryId"), String)).Selected = True
                End If

                ddlPageSize.ClearSelection()
                ' The session page size must match an item value of ddlPageSize, for the same
                ' reason.
                ddlPageSize.Items.FindByValue(CType(Session("PageSize"), String)).Selected = True
            Catch ex As Exception
                litErrMessage.Text = "ERROR: " & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & strMethodName
            End Try

            ' The grid is loaded even when setting the dropdowns failed, unless the category list
            ' itself could not be read.
            If MyGridDataGet() = False Then
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False with a message in litErrMessage when data cannot be read. Returns True once
    ''' the grid is bound, with pager buttons, tooltips and count literals set to match.
    ''' </summary>
    Private Function MyGridDataGet() As Boolean

        Dim arDataSet As DataSet
        Dim arDataView As DataView
        Dim strMethodName As String
        Dim strMyConnect As String
        Dim intRowCount As Int32
        Dim intRemainder As Int32
        Dim intColCount As Int32
        Dim strCommand As String
        Dim strSortField As String

        Dim MyReturnValue As Boolean = False
        strMethodName = gTitleText & ":MyGridDataGet()"

        'Select * file of Master table in Customer table (including Latest Activity table info)
        strCommand = "exec spCustomerGetAll "
        ' The parameter name is appended only when a category is stored. The same test at the
        ' Parameters.Add below must stay identical, so the command text and parameter list always
        ' agree. A missing session value converts to Nothing, which equals "" here, so the
        ' unfiltered call is used.
        If CType(Session("tempCategoryId"), String) <> "" Then
            strCommand &= "@CategoryId"
        End If

        arDataSet = New DataSet
        arDataView = New DataView

        'Get Database Connection String
        If ConnectionStringGet(strMyConnect, litErrMessage, gTitleText) = False Then
            Exit Function
        End If
        Dim sqlConnect As New SqlConnection
        sqlConnect.ConnectionString = strMyConnect

        Try
            sqlConnect.Open()
            Dim adp As New SqlDataAdapter(strCommand, sqlConnect)
            If CType(Session("tempCategoryId"), String) <> "" Then
                adp.SelectCommand.Parameters.Add(New SqlParameter("@CategoryId", Session("tempCategoryId")))
            End If
            'The TableName associates with the datagrid DataMember attribute in the HierarGrid.ascx
            adp.Fill(arDataSet, "dsMyData")
            ' The command returns two result sets, which Fill names dsMyData and dsMyData1. They
            ' are renamed by position, so the procedure must return customers first and contacts
            ' second. A missing second result set makes Tables(1) throw here.
            arDataSet.Tables(0).TableName = "Customer"
            arDataSet.Tables(1).TableName = "Contact"
            'Create Data Relation
            Dim parentColumn As DataColumn
            Dim childColumn As DataColumn
            parentColumn = arDataSet.Tables(0).Columns("CustomerId")
            childColumn = arDataSet.Tables(1).Columns("CustomerId")
            Dim parentRelation As DataRelation
            ' The relation lets each customer row reach its contact rows by CustomerId. Passing
            ' False creates no constraints, so a contact whose CustomerId has no customer row does
            ' not make Add throw.
            parentRelation = New DataRelation("Cust_Contact", parentColumn, childColumn, False)
            arDataSet.Relations.Add(parentRelation)
        Catch err As SqlException
            ' Numbers of 50000 and above are messages raised by the stored procedure, shown as
            ' they are. Lower numbers are server errors and get the full report text.
            If err.Number >= 50000 Then
                litErrMessage.Text = err.Message
            Else
                litErrMessage.Text = "SQL ERROR: " & err.Number.ToString & "<br>" & err.Message & _
                        "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & strMethodName
            End If
            sqlConnect.Close()
            GoTo CloseAndExit
        Catch ex As Exception
            litErrMessage.Text = "ERROR: " & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & strMethodName
            sqlConnect.Close()
            GoTo CloseAndExit
        End Try

        Try
            arDataView = arDataSet.Tables("Customer").DefaultView
            intRowCount = arDataSet.Tables("Customer").Rows.Count
        Catch ex As Exception
            litErrMessage.Text = "ERROR: " & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & strMethodName
            hgMyGrid.CurrentPageIndex = 0
            GoTo CloseAndExit
        Finally
            ' The data is already filled into the disconnected DataSet, so the connection can be
            ' closed before binding.
            If Not sqlConnect Is Nothing Then
                sqlConnect.Close()
            End If
        End Try

        ' Columns are counted from the end of the grid: the last 8 and 7 are location, the last 6
        ' and 5 are financial. Example: with 14 columns, indexes 6 and 7 are location and 8 and 9
        ' are financial. Adding a column after these shifts every index.
        intColCount = hgMyGrid.Columns.Count

        'This code will show Financial info columns when the checkbox is checked
        If Not ckbFinancial.Checked Then
            hgMyGrid.Columns(intColCount - 6).Visible = False
            hgMyGrid.Columns(intColCount - 5).Visible = False
        Else
            hgMyGrid.Columns(intColCount - 6).Visible = True
            hgMyGrid.Columns(intColCount - 5).Visible = True
        End If

        'This code will show Location info columns when the checkbox is checked
        If Not ckbLocation.Checked Then
            hgMyGrid.Columns(intColCount - 8).Visible = False
            hgMyGrid.Columns(intColCount - 7).Visible = False
        Else
            hgMyGrid.Columns(intColCount - 8).Visible = True
            hgMyGrid.Columns(intColCount - 7).Visible = True
        End If

        ' The page size lives in the session so it survives across requests. RePage stores it
        ' before rebinding.
        hgMyGrid.PageSize = CType(Session("PageSize"), Integer)

        'Code below is to calculate and display correct field content in the Record Count literal
        If intRowCount = 1 Then
            litRecordData.Text = "1 record&nbsp;-&nbsp;"
        Else
            litRecordData.Text = intRowCount.ToString & " records&nbsp;-&nbsp;"
        End If

        ' The sort field is kept in a literal so it survives postbacks through view state, and is
        ' reapplied on every rebind.
        strSortField = litSortField.Text
        If strSortField <> "" Then
            arDataView.Sort = strSortField
            Select Case strSortField
                Case "CustomerId"
                    litRecordData.Text = litRecordData.Text & "sorted by Id No. -"
                Case "CustomerName"
                    litRecordData.Text = litRecordData.Text & "sorted by Customer Name -"
                Case "LookupDescrip"
                    litRecordData.Text = litRecordData.Text & "sorted by Lookup Value -"
                Case "CategoryDescrip"
                    litRecordData.Text = litRecordData.Text & "sorted by Category -"
                Case "NoOfEmployees"
                    litRecordData.Text = litRecordData.Text & "sorted by No. of Employees -"
                Case "AccountBalance"
                    litRecordData.Text = litRecordData.Text & "sorted by Account Balance -"
                Case Else
                    ' Sort expressions not listed above are shown as their raw column name.
                    litRecordData.Text = litRecordData.Text & "sorted by " & strSortField & " -"
            End Select
        Else
            litRecordData.Text = litRecordData.Text & "not sorted -"
        End If

        If intRowCount = 0 Then
            'Do no allow user to navigate through the grid any place if there is no data
            FirstButton.Enabled = False
            FirstButton.ToolTip = "First Page (there is no data to view)"
            FirstButton.ImageUrl = "images/bFirstX.gif"

            PrevButton.Enabled = False
            PrevButton.ToolTip = "Previous Page (there is no data to view)"
            PrevButton.ImageUrl = "images/bPrevX.gif"

            NextButton.Enabled = False
            NextButton.ToolTip = "Next Page (there is no data to view)"
            NextButton.ImageUrl = "images/bNextX.gif"

            LastButton.Enabled = False
            LastButton.ToolTip = "Last Page (there is no data to view)"
            LastButton.ImageUrl = "images/bLastX.gif"

            EditButton.ImageUrl = "images/bEditX.gif"
            EditButton.Enabled = False

            ExcelButton.ImageUrl = "images/bExcelX.gif"
            ExcelButton.Enabled = False
        Else
            EditButton.ImageUrl = "images/bEdit.gif"
            EditButton.Enabled = True

            ExcelButton.ImageUrl = "images/bExcel.gif"
            ExcelButton.Enabled = True

            ' Tooltips are refreshed only when the buttons are enabled. Disabled buttons keep the
            ' fixed text set in the Else branch.
            If hgMyGrid.CurrentPageIndex <> 0 Then 'This is not the first page of data
                'Prev_Buttons Function will display correct data in tool tips for the past page buttons
                Prev_Buttons()
                'Make sure Prev - First Buttons are enabled since this is not the first page of data
                FirstButton.Enabled = True
                FirstButton.ImageUrl = "images/bFirst.gif"

                PrevButton.Enabled = True
                PrevButton.ImageUrl = "images/bPrev.gif"
            Else
                'Do not allow user to go to Previous and First Pages - this is the first page already
                FirstButton.Enabled = False
                FirstButton.ToolTip = "First Page (you are viewing the first page)"
                FirstButton.ImageUrl = "images/bFirstX.gif"

                PrevButton.Enabled = False
                PrevButton.ToolTip = "Previous Page (you are viewing the first page)"
                PrevButton.ImageUrl = "images/bPrevX.gif"
            End If

            If hgMyGrid.CurrentPageIndex <> (intRowCount - 1) \ hgMyGrid.PageSize Then 'This is not the last page of data?
                'Next_Buttons Function will display correct data in tool tips for the next page buttons
                Next_Buttons(intRowCount)
                'Make sure Next - Last Buttons are enabled since this is not the last page
                NextButton.Enabled = True
                NextButton.ImageUrl = "images/bNext.gif"

                LastButton.Enabled = True
                LastButton.ImageUrl = "images/bLast.gif"
            Else
                'Do not allow user to navigate to next/last pages because this is the last page
                NextButton.Enabled = False
                NextButton.ToolTip = "Next Page (you  are on the last page)"
                NextButton.ImageUrl = "images/bNextX.gif"

                LastButton.Enabled = False
                LastButton.ToolTip = "Last Page (you  are on the last page)"
                LastButton.ImageUrl = "images/bLastX.gif"
            End If

        End If '  If intRowCount = 0 

        'Code below is to calculate and display correct field content (x of y) in the Page Count literal
        intRemainder = intRowCount Mod hgMyGrid.PageSize
        If intRemainder = 0 And intRowCount > 0 Then
            litPageData.Text = "Page " & hgMyGrid.CurrentPageIndex + 1 & " of " & (intRowCount \ hgMyGrid.PageSize)

        Else
            litPageData.Text = "Page " & hgMyGrid.CurrentPageIndex + 1 & " of " & (intRowCount \ hgMyGrid.PageSize) + 1
        End If

        'Bind Data Table to Data Grid
        hgMyGrid.DataSource = arDataView

        hgMyGrid.DataBind()

        MyReturnValue = True '   All done - successfully

CloseAndExit:
        Return MyReturnValue

    End Function

    ''' <summary>
    ''' Every expanded row uses the same contact template.
    ''' </summary>
    Private Sub hgMyGrid_TemplateSelection(ByVal sender As Object, ByVal e As DBauer.Web.UI.WebControls.HierarGridTemplateSelectionEventArgs) Handles hgMyGrid.TemplateSelection
        ' property TemplateFilename should contain the filename of a user control (*.ascx)
        e.TemplateFilename = "Templates\\Contact.ascx"
    End Sub

    Protected Sub hgMyGrid_EditCommand(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles hgMyGrid.EditCommand

        litErrMessage.Text = ""
        ' ItemIndex is the row position within the current page, and DataKeys holds the keys of
        ' the rows on that page in the same order.
        Session("tempCustomerId") = hgMyGrid.DataKeys(E.Item.ItemIndex)
        Response.Redirect("CustomerEdit.aspx")
    End Sub

    Protected Sub hgMyGrid_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles hgMyGrid.SortCommand

        litErrMessage.Text = ""
        litSortField.Text = e.SortExpression
        ' Sorting returns to the first page, so the user sees the start of the new order.
        hgMyGrid.CurrentPageIndex = 0

        If MyGridDataGet() = False Then
            Exit Sub
        End If
    End Sub

    Protected Sub hgMyGrid_Page(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles hgMyGrid.PageIndexChanged

        litErrMessage.Text = ""
        hgMyGrid.CurrentPageIndex = e.NewPageIndex

        If MyGridDataGet() = False Then
            Exit Sub
        End If
    End Sub

    Protected Sub hgMyGrid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles hgMyGrid.ItemDataBound

        Dim ctlDelete As System.Web.UI.WebControls.ImageButton

        ' Header, footer and pager rows have no butDelete control, so only data rows are handled.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            ctlDelete = CType(e.Item.Cells(0).FindControl("butDelete"), ImageButton)
            ' Returning false from the client handler cancels the postback, so DeleteCommand fires
            ' only after the user confirms.
            ctlDelete.Attributes.Add("onclick", "return getconfirm();")

            If e.Item.ItemType = ListItemType.Item Then
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='#dcdcea';this.style.color='mediumblue'")
                e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='#EEEEEE';this.style.color='navy'")
            Else
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='#dcdcea';this.style.color='mediumblue'")
                e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='Gainsboro';this.style.color='navy'")
            End If

            'If Impt Contact is marked - make Customer name purple, otherwise check the next flag for blue
            If e.Item.Cells(11).Text.Equals("True") Then
                e.Item.Cells(1).ForeColor = System.Drawing.Color.Purple
                e.Item.Cells(2).ForeColor = System.Drawing.Color.Purple
            Else
                If e.Item.Cells(12).Text.Equals("True") Then
                    e.Item.Cells(1).ForeColor = System.Drawing.Color.Blue
                    e.Item.Cells(2).ForeColor = System.Drawing.Color.Blue
                End If
            End If
        End If

    End Sub

    Protected Sub hgMyGrid_Delete(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles hgMyGrid.DeleteCommand

        litErrMessage.Text = ""
        Dim strMethodName As String = gTitleText & ":hgMyGrid_Delete()"
        Dim strMyConnect As String
        Dim cmd As SqlCommand
        Dim sqlConnect As SqlConnection
        Dim param As SqlParameter
        Dim strSprocName As String

        'Here 'E' is the current drilldown_item from which we copy values returned to our DataGrid
        'Set stored procedure name
        strSprocName = "spCustomerDel"

        'Get Database Connection String
        If ConnectionStringGet(strMyConnect, litErrMessage, gTitleText) = False Then
            Exit Sub
        End If
        sqlConnect = New SqlConnection
        sqlConnect.ConnectionString = strMyConnect

        cmd = New SqlCommand

        Try
            'Open Database Connection
            sqlConnect.Open()
            'Initialize SQL Command object
            cmd.Connection = sqlConnect
            cmd.CommandText = strSprocName
            cmd.CommandType = CommandType.StoredProcedure
            param = New SqlParameter("@CustomerId", SqlDbType.Int)
            ' The key comes from the row clicked on the current page, and the procedure receives
            ' it as an int.
            param.Value = hgMyGrid.DataKeys(E.Item.ItemIndex)
            cmd.Parameters.Add(param)
            cmd.ExecuteNonQuery()
        Catch err As SqlException
            ' Only error number 50000 is shown as plain text here. Every other number gets the
            ' full report text.
            If err.Number = 50000 Then
                litErrMessage.Text = err.Message
            Else
                litErrMessage.Text = "SQL ERROR: " & err.Number.ToString & "<br>" & err.Message & _
                        "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & strMethodName
            End If
        Catch ex As Exception
            litErrMessage.Text = "ERROR: " & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & strMethodName
        Finally
            'command is linked to sqlConnect
            If Not cmd.Connection Is Nothing Then
                cmd.Connection.Close()
            End If
            If Not sqlConnect Is Nothing Then
                sqlConnect.Close()
            End If
        End Try

        ' DataGrid throws when CurrentPageIndex is past the last page, so an index beyond the page
        ' count, or the page whose only row was deleted, is reset to the first page before rebinding.
        If hgMyGrid.CurrentPageIndex > hgMyGrid.PageCount - 1 Or hgMyGrid.Items.Count = 1 Then
            hgMyGrid.CurrentPageIndex = 0
        End If

        If MyGridDataGet() = False Then
            Exit Sub
        End If
    End Sub

    Private Function SecurityValidate() As Boolean
        Dim MyReturnValue As Boolean = False
        ' A missing session value compares as 0 and is redirected. Response.Redirect ends the
        ' request, so this function returns only after the check has passed, always with True.
        If Session("UserId") <= 0 Then
            Response.Redirect("Login.aspx")
        End If
        'everything is OK - let user in
        MyReturnValue = True
        Return MyReturnValue
    End Function

    Private Sub LiteralsSet()

        'Literals/labels are set here
        title.InnerText = gTitleText
        litPageName.Text = gTitleText
        'Set Branch info links
        hlBranchInfo0.NavigateUrl = "Main.aspx"
        hlBranchInfo0.Text = "Main Menu"

        litBranchInfo1.Text = "&nbsp;>&nbsp;"

        hlBranchInfo1.NavigateUrl = "Customer.aspx"
        hlBranchInfo1.Text = "Customer"
    End Sub

    Protected Sub PagerButtonClick(ByVal sender As Object, ByVal e As ImageClickEventArgs)

        ' CommandArgument is read late bound from the clicked button. Select Case compares
        ' case-sensitively, so arguments must be the exact lowercase words below.
        Dim arg As String = sender.CommandArgument
        litErrMessage.Text = ""
        Select Case arg
            Case "next"
                If hgMyGrid.CurrentPageIndex < hgMyGrid.PageCount - 1 Then
                    hgMyGrid.CurrentPageIndex += 1 'Go Down One Page
                End If
            Case "prev"
                If hgMyGrid.CurrentPageIndex > 0 Then
                    hgMyGrid.CurrentPageIndex -= 1 'Go Up One Page
                End If
            Case "last"
                hgMyGrid.CurrentPageIndex = hgMyGrid.PageCount - 1
            Case "first"
                hgMyGrid.CurrentPageIndex = 0
            Case "edit"
                ' Customer id 0 is passed to the edit screen when it is opened from the toolbar
                ' rather than from a grid row.
                Session("tempCategoryId") = ddlCategoryFilter.SelectedItem.Value
                Session("tempCustomerId") = 0
                Response.Redirect("CustomerEdit.aspx")
            Case "new"
                Session("tempCategoryId") = ddlCategoryFilter.SelectedItem.Value
                Response.Redirect("CustomerAdd.aspx")
            Case "excel"
                ' The script is written ahead of the page output and opens the report in a new
                ' window. This page still rebinds below.
                Response.Write("<script>window.open('CustomerRpt.aspx');</script>")
            Case Else
                litErrMessage.Text = "ERROR: Unexpected pager button argument: " & arg & "<br>" & _
                "Please note down/screenshot this message and report to Administrator<br>" & _
                "Location: " & "PagerButtonClick()"
        End Select

        If MyGridDataGet() = False Then
            Exit Sub
        End If
    End Sub

    Protected Sub RePage(ByVal sender As Object, ByVal e As System.EventArgs)

        litErrMessage.Text = ""
        Dim strMethodName As String = gTitleText & ":RePage()"
        ' The selected value must be a whole number. The page index is reset because the old index
        ' may not exist at the new size.
        Session("PageSize") = CInt(ddlPageSize.SelectedItem.Value)
        hgMyGrid.CurrentPageIndex = 0

        If MyGridDataGet() = False Then
            Exit Sub
        End If
    End Sub

    Private Sub Prev_Buttons()

        'Procedure will display correct toop tips for the past page buttons

        Dim strRecOrRecs As String
        Dim strPageSize As String

        'init vars
        If hgMyGrid.PageSize = 1 Then
            strRecOrRecs = " record"
        Else
            strRecOrRecs = " records"
        End If

        If hgMyGrid.CurrentPageIndex > 0 Then
            strPageSize = hgMyGrid.PageSize
            PrevButton.ToolTip = "< Go to Previous " & strPageSize & strRecOrRecs & " - {Alt}V"
            FirstButton.ToolTip = "<< Go to First " & strPageSize & strRecOrRecs & " - {Alt}T"
        End If
    End Sub

    Private Sub Next_Buttons(ByVal argRcdCount As Int32)

        Dim strPageSize As String
        Dim intRemainder As Int32
        Dim strRecOrRecs As String

        'INIT VARS
        strPageSize = hgMyGrid.PageSize.ToString
        ' A remainder of 0 means the last page is full, so it holds a full page size of records.
        intRemainder = argRcdCount Mod hgMyGrid.PageSize
        If intRemainder = 0 Then
            intRemainder = hgMyGrid.PageSize
        End If

        ' The singular is used when the last page holds one record or every page holds one.
        If intRemainder = 1 Or hgMyGrid.PageSize = 1 Then

            LastButton.ToolTip = "Go to Last record >> - {Alt}L"
            strRecOrRecs = " record"
        Else
            LastButton.ToolTip = "Go to Last " & intRemainder & " records >> - {Alt}L"
            strRecOrRecs = " records"
        End If

        ' The next page is the last one, so it holds only the remainder. Example: 25 rows with
        ' size 10 on page index 1 of 3 gives "Next 5 records". 30 rows give a remainder of 0,
        ' which becomes 10.
        If hgMyGrid.CurrentPageIndex + 1 = (argRcdCount - 1) \ hgMyGrid.PageSize Then
            NextButton.ToolTip = "Go to Next " & intRemainder & strRecOrRecs & " > - {Alt}X"
        Else
            NextButton.ToolTip = "Go to Next " & strPageSize & IIf(hgMyGrid.PageSize = 1, " record", " records") & " > - {Alt}X"
        End If
    End Sub

    ''' <summary>
    ''' Returns False with a message in litErrMessage when the category list cannot be read, which
    ''' stops the first load.
    ''' </summary>
    Private Function PopulateDropDownLists() As Boolean

        Dim arDataSet As DataSet
        Dim strMethodName As String
        Dim strMyConnect As String
        Dim strCommand As String
        Dim MyReturnValue As Boolean = False

        strMethodName = gTitleText & ":PopulateDropDownLists()"

        'Get list of categories for DropDown list - will get those which are used only
        strCommand = "exec spCategoryGetUsed"

        arDataSet = New DataSet
        'Get Database Connection String
        If ConnectionStringGet(strMyConnect, litErrMessage, gTitleText) = False Then
            Exit Function
        End If
        Dim sqlConnect As New SqlConnection
        sqlConnect.ConnectionString = strMyConnect
        Try
            sqlConnect.Open()
            Dim adp As New SqlDataAdapter(strCommand, sqlConnect)
            adp.Fill(arDataSet, "DDLDataTable1")
            ddlCategoryFilter.DataSource = arDataSet.Tables("DDLDataTable1").DefaultView
            ddlCategoryFilter.DataBind()
        Catch err As SqlException
            If err.Number >= 50000 Then
                litErrMessage.Text = err.Message
            Else
                litErrMessage.Text = "SQL ERROR: " & err.Number.ToString & "<br>" & err.Message & _
                        "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & strMethodName
            End If
            Exit Function
        Catch ex As Exception
            litErrMessage.Text = "ERROR: " & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & strMethodName
            Exit Function
        Finally
            If Not sqlConnect Is Nothing Then
                sqlConnect.Close()
            End If
        End Try

        MyReturnValue = True
        Return MyReturnValue

    End Function

    Protected Sub SelectionCriteriaChanged(ByVal source As Object, ByVal e As System.EventArgs)
        'This code will execute when user selects one of the values of the Category Dropdown list - ddlCategory
        Session("tempCategoryId") = ddlCategoryFilter.SelectedItem.Value
        litErrMessage.Text = ""
        ' A new filter may have fewer pages, so the index is reset to the first page.
        hgMyGrid.CurrentPageIndex = 0
        If MyGridDataGet() = False Then
            Exit Sub
        End If
    End Sub

    Protected Sub OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        'This code will execute when user clicks Main Menu Button at the top of the screen
        Dim strMethodName As String = gTitleText & ":OnButtonClick()"
        litErrMessage.Text = ""
        Response.Redirect("Main.aspx")
    End Sub

End Class
