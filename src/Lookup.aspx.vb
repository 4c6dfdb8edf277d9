' Code-behind for a page that lists lookup rows in a DataGrid and lets a signed-in user sort,
' edit, delete and add them through stored procedures. Every action ends by calling MyGridDataGet,
' which reloads all rows, applies the saved sort and rebinds the grid. Two Literal controls hold
' state across postbacks: litSortField keeps the current sort expression and litUpdateFlag keeps
' "Y" while an edit or add is open. Sort, edit, delete, add and the menu button refuse to run
' while that flag is "Y", so the user must first save or cancel. Database errors are written into
' litErrMessage rather than thrown.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.Mail


Public Class Lookup
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Used as the page title, the breadcrumb page name and the prefix of every error location, for
    ''' example "View / Edit Lookup Data:MyGridDataGet()".
    ''' </summary>
    Private gTitleText As String = "View / Edit Lookup Data"

    Protected WithEvents dgMyGrid As System.Web.UI.WebControls.DataGrid
    Protected WithEvents litPageName As System.Web.UI.WebControls.Literal
    Protected WithEvents litLoadedAt As System.Web.UI.WebControls.Literal
    Protected WithEvents imgLogo As System.Web.UI.WebControls.Image
    Protected WithEvents MyBottomNav As TfsDemo.ucBottomNav
    Protected WithEvents MyMenu As TfsDemo.ucMenu
    Protected WithEvents hlBranchInfo0 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents litBranchInfo1 As System.Web.UI.WebControls.Literal
    Protected WithEvents hlBranchInfo1 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents litErrMessage As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Its Text holds the sort expression between postbacks, and MyGridDataGet applies it on every
    ''' rebind; an empty value leaves rows in the order the procedure returns them.
    ''' </summary>
    Protected WithEvents litSortField As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Holds "Y" while a row edit or an add is in progress and "N" (or empty) otherwise; handlers
    ''' read it to block other actions.
    ''' </summary>
    Protected WithEvents litUpdateFlag As System.Web.UI.WebControls.Literal
    Public title As System.Web.UI.HtmlControls.HtmlGenericControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The security check comes first so an unauthenticated request never reaches data access.
    ''' Literals are set on every request, but the grid is loaded only on the first GET, because
    ''' each postback handler rebinds the grid itself after it acts.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here

        If SecurityValidate() = False Then
            Exit Sub
        End If

        LiteralsSet()

        If IsPostBack = True Then
            Exit Sub
        End If

        If MyGridDataGet() = False Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Loads every row with spLookupGetAll into a DataSet table named "dsMyData", sorts its default
    ''' view by litSortField and binds it to dgMyGrid. Returns True only when binding happened; on
    ''' any failure it puts a message in litErrMessage, returns False and leaves the grid unbound.
    ''' </summary>
    Private Function MyGridDataGet() As Boolean
        Dim MyFunctionReturnValue As Boolean = False
        Dim CurrentLocation As String
        Dim DBConnectionString As String
        Dim TheSortField As String
        Dim TheSQL As String = "exec spLookupGetAll"

        Dim MyDSet As New DataSet
        Dim MyDView As New DataView

        CurrentLocation = gTitleText & ":MyGridDataGet()"

        ' If the connection string cannot be obtained, the function exits and returns the initial
        ' False.
        If vbGeneral.ConnectionStringGet(DBConnectionString, litErrMessage, gTitleText) = False Then
            Exit Function
        End If

        Dim Connection As New SqlClient.SqlConnection
        Connection.ConnectionString = DBConnectionString

        Try
            Connection.Open()
            Dim myAdapter As New SqlClient.SqlDataAdapter(TheSQL, Connection)
            myAdapter.Fill(MyDSet, "dsMyData")
        Catch ex As SqlClient.SqlException
            ' Error numbers of 50000 and above are shown as plain messages; lower numbers get the
            ' full diagnostic text with the number and the location.
            If ex.Number >= 50000 Then
                litErrMessage.Text = ex.Message
            Else
                litErrMessage.Text = "SQL ERROR: " & ex.Number.ToString & "<br>" & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & CurrentLocation
            End If
            ' The connection is closed here because these Exit Function paths leave before the
            ' second Try, whose Finally does the normal close.
            Connection.Close()
            Exit Function
        Catch ex As Exception
            litErrMessage.Text = "ERROR: " & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & CurrentLocation
            Connection.Close()
            Exit Function
        End Try

        Try
            ' A missing "dsMyData" table lands in the Catch below, which also resets the grid to
            ' the first page.
            MyDView = MyDSet.Tables("dsMyData").DefaultView
        Catch ex As Exception
            litErrMessage.Text = "ERROR: " & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & CurrentLocation
            dgMyGrid.CurrentPageIndex = 0
            Exit Function
        Finally
            If Not (Connection Is Nothing) Then
                Connection.Close()
            End If
        End Try

        TheSortField = litSortField.Text
        If TheSortField <> "" Then
            ' DataView.Sort takes the expression as given, for example "LookupDescrip" or
            ' "LookupDescrip DESC"; a column name the view lacks raises an exception that this
            ' method does not catch.
            MyDView.Sort = TheSortField
        End If

        dgMyGrid.DataSource = MyDView
        dgMyGrid.DataBind()

        MyFunctionReturnValue = True

        Return MyFunctionReturnValue

    End Function

    Protected Sub dgMyGrid_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles dgMyGrid.SortCommand

        ' Sorting while an edit is open would rebind and lose the user's changes, so the request
        ' is refused.
        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the update before continuing!!!"
            Exit Sub
        End If

        litErrMessage.Text = ""

        ' Storing the expression before the rebind lets later postbacks (paging, edit, delete)
        ' keep the same order, and the page index returns to 0 so the user starts at the top of
        ' the new order.
        litSortField.Text = e.SortExpression
        dgMyGrid.CurrentPageIndex = 0

        If MyGridDataGet() = False Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Enters edit mode for the clicked row; the flag is set before rebinding so every other action
    ''' is blocked until Update or Cancel runs.
    ''' </summary>
    Protected Sub dgMyGrid_Edit(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.EditCommand

        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the update before continuing!!!"
            Exit Sub
        End If

        litUpdateFlag.Text = "Y"
        litErrMessage.Text = ""

        ' Set EditItemIndex property to the index of the item clicked 
        ' in the DataGrid control to enable editing for that item. Be sure
        ' to rebind the DataGrid to the data source to refresh the control.

        dgMyGrid.EditItemIndex = E.Item.ItemIndex
        If MyGridDataGet() = False Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Adds client behaviour to each data row as it is bound; header, footer and edit rows are
    ''' skipped.
    ''' </summary>
    Protected Sub dgMyGrid_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgMyGrid.ItemDataBound
        ' Execute the following logic for Items
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim Deletebutton As ImageButton = CType(e.Item.Cells(0).FindControl("butDelete"), ImageButton)
            ' Because the handler returns the result of getconfirm, the postback for delete goes
            ' ahead only when that script returns true.
            Deletebutton.Attributes.Add("onclick", "return getconfirm();")

            ' Both row types share the same hover colours; they differ only in the colour restored
            ' on mouse-out (#EEEEEE for items, Gainsboro for alternating items), matching the
            ' grid's row striping.
            If e.Item.ItemType = ListItemType.Item Then
                ' Set onmouseover attribute to highlight the cell with blue
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='#dcdcea';this.style.color='#003366'")
                ' Set onmouseout attribute to remove the highlight from the cell.
                e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='#EEEEEE';this.style.color='navy'")
            Else
                ' Set onmouseover attribute to highlight the cell with blue
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='#dcdcea';this.style.color='#003366'")
                ' Set onmouseout attribute to remove the highlight from the cell.
                e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='Gainsboro';this.style.color='navy'")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes the clicked row through spLookupDel using its key from DataKeys, then rebinds
    ''' whether or not the delete succeeded, so the grid shows current data next to any error
    ''' message.
    ''' </summary>
    Protected Sub dgMyGrid_Delete(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.DeleteCommand

        Dim CurrentLocation As String
        Dim DBConnectionString As String
        Dim cmdSQL As SqlCommand
        Dim ConnectionSQL As SqlConnection
        Dim TheParameter As SqlParameter
        Dim TheSQL As String

        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the update before continuing!!!"
            Exit Sub
        End If

        litErrMessage.Text = ""

        CurrentLocation = gTitleText & ":dgMyGrid_Delete()"

        TheSQL = "spLookupDel"

        If vbGeneral.ConnectionStringGet(DBConnectionString, litErrMessage, gTitleText) = False Then
            Exit Sub
        End If

        ConnectionSQL = New SqlConnection
        ConnectionSQL.ConnectionString = DBConnectionString
        cmdSQL = New SqlCommand

        Try
            ConnectionSQL.Open()
            cmdSQL.Connection = ConnectionSQL
            cmdSQL.CommandText = TheSQL
            cmdSQL.CommandType = CommandType.StoredProcedure

            ' Create Parameter @LookupId
            TheParameter = New SqlParameter("@LookupId", SqlDbType.Int)
            ' DataKeys is indexed by the row's position on the current page, so ItemIndex 0 is the
            ' first row shown on this page, not the first row in the table.
            TheParameter.Value = dgMyGrid.DataKeys.Item(E.Item.ItemIndex)
            cmdSQL.Parameters.Add(TheParameter)

            cmdSQL.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            ' Only error number exactly 50000 is shown as a plain message here; MyGridDataGet also
            ' treats higher numbers that way.
            If ex.Number = 50000 Then
                ' Catching Error Code from RaisError from Stored Procedures
                litErrMessage.Text = ex.Message
            Else
                litErrMessage.Text = "SQL ERROR: " & ex.Number.ToString & "<br>" & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & CurrentLocation
            End If
        Catch ex As Exception
            litErrMessage.Text = "ERROR: " & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & CurrentLocation
        Finally
            If Not (cmdSQL.Connection Is Nothing) Then
                cmdSQL.Connection.Close()
            End If
            If Not (ConnectionSQL Is Nothing) Then
                ConnectionSQL.Close()
            End If
        End Try

        ' Reset to first page if required
        If dgMyGrid.CurrentPageIndex > (dgMyGrid.PageCount - 1) Then
            dgMyGrid.CurrentPageIndex = 0
        End If

        If MyGridDataGet() = False Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Saves the edited description through spLookupSet. It runs without checking the flag because
    ''' it is the action that ends an open edit.
    ''' </summary>
    Protected Sub dgMyGrid_Update(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.UpdateCommand

        Dim CurrentLocation As String
        Dim DBConnectionString As String
        Dim cmdSQL As SqlCommand
        Dim ConnectionSQL As SqlConnection
        Dim TheParameter As SqlParameter
        Dim TheSQL As String
        Dim TheTextBox As TextBox

        litErrMessage.Text = ""

        CurrentLocation = gTitleText & ":dgMyGrid_Update()"
        TheSQL = "spLookupSet"

        If vbGeneral.ConnectionStringGet(DBConnectionString, litErrMessage, gTitleText) = False Then
            Exit Sub
        End If

        ConnectionSQL = New SqlConnection
        ConnectionSQL.ConnectionString = DBConnectionString
        cmdSQL = New SqlCommand

        Try
            ConnectionSQL.Open()
            cmdSQL.Connection = ConnectionSQL
            cmdSQL.CommandText = TheSQL
            cmdSQL.CommandType = CommandType.StoredProcedure

            ' Create Parameter @LookupId
            TheParameter = New SqlParameter("@LookupId", SqlDbType.Int)
            ' The key comes from DataKeys and only the description is read from the edit row, so
            ' the key itself cannot be changed here.
            TheParameter.Value = dgMyGrid.DataKeys.Item(E.Item.ItemIndex)
            cmdSQL.Parameters.Add(TheParameter)

            ' Create Parameter @LookupDescrip
            TheParameter = New SqlParameter("@LookupDescrip", SqlDbType.VarChar, 100)
            ' The edit template must contain a TextBox with this ID; if it is missing, the cast
            ' yields Nothing and the next line's exception is caught as a general error.
            TheTextBox = CType(E.Item.FindControl("edit_LookupDescrip"), TextBox)
            TheParameter.Value = TheTextBox.Text
            cmdSQL.Parameters.Add(TheParameter)

            cmdSQL.ExecuteNonQuery()
        Catch ex As SqlClient.SqlException
            If ex.Number = 50000 Then
                ' Catching Error Code from RaisError from Stored Procedures
                litErrMessage.Text = ex.Message
            Else
                litErrMessage.Text = "SQL ERROR: " & ex.Number.ToString & "<br>" & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & CurrentLocation
            End If
            ' On failure the handler exits before the flag is cleared and before rebinding, so the
            ' row stays in edit mode and the user can correct the entry or cancel.
            Exit Sub
        Catch ex As Exception
            litErrMessage.Text = "ERROR: " & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & CurrentLocation
            Exit Sub
        Finally
            If Not (cmdSQL.Connection Is Nothing) Then
                cmdSQL.Connection.Close()
            End If
            If Not (ConnectionSQL Is Nothing) Then
                ConnectionSQL.Close()
            End If
        End Try

        ' Edit mode ends only after a successful save: the flag returns to "N" and EditItemIndex
        ' -1 makes the rebind render every row read-only.
        litUpdateFlag.Text = "N"
        dgMyGrid.EditItemIndex = -1

        If MyGridDataGet() = False Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Leaves edit mode without saving; the rebind reloads the row from the database, dropping
    ''' whatever was typed.
    ''' </summary>
    Protected Sub dgMyGrid_Cancel(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.CancelCommand

        litErrMessage.Text = ""

        ' Set Update Flag & Unset Editing Mode
        litUpdateFlag.Text = "N"
        dgMyGrid.EditItemIndex = -1
        If MyGridDataGet() = False Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Handles the add-row commands by name: "AddEdit" opens the add controls, "AddCancel" closes
    ''' them and "AddSave" inserts through spLookupAdd. Any other command name writes an error
    ''' message.
    ''' </summary>
    Private Sub dgMyGrid_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgMyGrid.ItemCommand

        Dim CurrentLocation As String
        Dim DBConnectionString As String
        Dim cmdSQL As SqlCommand
        Dim ConnectionSQL As SqlConnection
        Dim TheParameter As SqlParameter
        Dim TheSQL As String
        Dim TheImageButton As ImageButton
        Dim TheTextBox As TextBox

        litErrMessage.Text = ""
        CurrentLocation = gTitleText & ":dgMyGrid_ItemCommand()"
        Select Case e.CommandName
            Case "AddEdit"
                ' Exit Select leaves the flag unchanged, so an open edit stays protected.
                If litUpdateFlag.Text = "Y" Then
                    litErrMessage.Text = "Please save or cancel the update before continuing!!!"
                    Exit Select
                End If
                litUpdateFlag.Text = "Y"

                ' Hides the add button and shows the save button, the cancel button and the input
                ' box in the same grid item, so that item must define all four controls with these
                ' IDs.
                TheImageButton = CType(e.Item.FindControl("butAdd"), ImageButton)
                TheImageButton.Visible = False
                TheImageButton = CType(e.Item.FindControl("butAddSave"), ImageButton)
                TheImageButton.Visible = True
                TheImageButton = CType(e.Item.FindControl("butAddCancel"), ImageButton)
                TheImageButton.Visible = True
                TheTextBox = CType(e.Item.FindControl("add_LookupDescrip"), TextBox)
                TheTextBox.Visible = True

            ' No database call; rebinding rebuilds the grid's items.
            Case "AddCancel"
                litUpdateFlag.Text = "N"
                dgMyGrid.EditItemIndex = -1
                If MyGridDataGet() = False Then
                    Exit Sub
                End If

            Case "AddSave"
                TheSQL = "spLookupAdd"

                If vbGeneral.ConnectionStringGet(DBConnectionString, litErrMessage, gTitleText) = False Then
                    Exit Sub
                End If

                ConnectionSQL = New SqlConnection
                ConnectionSQL.ConnectionString = DBConnectionString
                cmdSQL = New SqlCommand

                Try
                    ConnectionSQL.Open()
                    cmdSQL.Connection = ConnectionSQL
                    cmdSQL.CommandText = TheSQL
                    cmdSQL.CommandType = CommandType.StoredProcedure

                    ' Create Parameter @LookupDescrip
                    TheParameter = New SqlParameter("@LookupDescrip", SqlDbType.VarChar, 100)
                    ' Reads the description from the same item that showed the add controls; its
                    ' text is the only value sent to the procedure.
                    TheTextBox = CType(e.Item.FindControl("add_LookupDescrip"), TextBox)
                    TheParameter.Value = TheTextBox.Text
                    cmdSQL.Parameters.Add(TheParameter)

                    cmdSQL.ExecuteNonQuery()
                Catch ex As SqlClient.SqlException
                    If ex.Number = 50000 Then
                        ' Catching Error Code from RaisError from Stored Procedures
                        litErrMessage.Text = ex.Message
                    Else
                        litErrMessage.Text = "SQL ERROR: " & ex.Number.ToString & "<br>" & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & CurrentLocation
                    End If
                    ' As in Update, a failed insert exits before clearing the flag, so the add
                    ' stays open.
                    Exit Sub
                Catch ex As Exception
                    litErrMessage.Text = "ERROR: " & ex.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & CurrentLocation
                    Exit Sub
                Finally
                    If Not (cmdSQL.Connection Is Nothing) Then
                        cmdSQL.Connection.Close()
                    End If
                    If Not (ConnectionSQL Is Nothing) Then
                        ConnectionSQL.Close()
                    End If
                End Try

                ' After a successful insert the flag is cleared and the rebind shows the new row
                ' where the saved sort places it.
                litUpdateFlag.Text = "N"
                dgMyGrid.EditItemIndex = -1

                If MyGridDataGet() = False Then
                    Exit Sub
                End If

            Case Else
                litErrMessage.Text = "ERROR: Unexpected Command Name " & e.CommandName & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & CurrentLocation
        End Select

    End Sub

    ''' <summary>
    ''' Sends any session whose UserId is not greater than zero to Login.aspx. Response.Redirect
    ''' with one argument ends the response, so in that case the True below is never returned to
    ''' Page_Load.
    ''' </summary>
    Private Function SecurityValidate() As Boolean

        Dim MyFunctionReturnValue As Boolean = False

        If Session("UserId") <= 0 Then
            Response.Redirect("Login.aspx")
        End If

        MyFunctionReturnValue = True

        Return MyFunctionReturnValue

    End Function

    ''' <summary>
    ''' Fills the page title and a breadcrumb of Main Menu &gt; Lookup; it runs on every request,
    ''' postbacks included.
    ''' </summary>
    Private Sub LiteralsSet()

        title.InnerText = gTitleText
        litPageName.Text = gTitleText

        hlBranchInfo0.NavigateUrl = "Main.aspx"
        hlBranchInfo0.Text = "Main Menu"

        litBranchInfo1.Text = "&nbsp;>&nbsp;"
        hlBranchInfo1.NavigateUrl = "Lookup.aspx"
        hlBranchInfo1.Text = "Lookup"

    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only when markup names it as a click handler. It returns
    ''' to Main.aspx unless an edit or add is open, in which case it shows the warning and stays.
    ''' </summary>
    Protected Sub OnButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim CurrentLocation As String = gTitleText & ":OnButtonClick()"
        litErrMessage.Text = ""

        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the update before continuing!!!"
            Exit Sub
        End If

        Response.Redirect("Main.aspx")
    End Sub

End Class
