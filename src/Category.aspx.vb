' Shows the category list in a sortable grid and lets a signed-in user add, edit and delete
' categories through stored procedures. Every grid event handler ends in MyGridDataGet, which
' reloads all categories from the database, applies the remembered sort and rebinds the grid, so
' no data is cached between requests. Two literals carry page state across postbacks. litSortField
' holds the current sort expression, and litUpdateFlag holds "Y" while an edit or add row is open,
' which blocks sorting, editing, deleting, starting another add and leaving the page. Errors from
' the database or elsewhere are written to litErrMessage instead of being thrown.
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient

Public Class Category
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "


    Protected WithEvents dgMyGrid As System.Web.UI.WebControls.DataGrid
    Protected WithEvents litPageName As System.Web.UI.WebControls.Literal
    Protected WithEvents MyBottomNav As TfsDemo.ucBottomNav
    Protected WithEvents MyMenu As TfsDemo.ucMenu
    Protected WithEvents hlBranchInfo0 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents litBranchInfo1 As System.Web.UI.WebControls.Literal
    Protected WithEvents hlBranchInfo1 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents litErrMessage As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Holds the last sort expression the user chose; empty means the rows keep the order in which
    ''' the stored procedure returns them.
    ''' </summary>
    Protected WithEvents litSortField As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Set to "Y" when an edit or add row opens and back to "N" when it is saved or cancelled;
    ''' handlers compare only against "Y", so any other value counts as not editing.
    ''' </summary>
    Protected WithEvents litUpdateFlag As System.Web.UI.WebControls.Literal

    Public title As System.Web.UI.HtmlControls.HtmlGenericControl

#End Region

    ''' <summary>
    ''' Shown as the page title and heading, and used as the prefix of the location text in every
    ''' error message, e.g. "View / Edit Category Data:MyGridDataGet()".
    ''' </summary>
    Dim gTitleText As String = "View / Edit Category Data"

    'this sub carries out everything upon page load
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here

        If SecurityValidate() = False Then
            'no need to put any codes here
        Else

            'shows the page Name:
            LiteralsSet()
            
            ' The grid is bound from the database only on the first request; on postbacks it is
            ' rebuilt from view state, and each event handler rebinds it after changing it.
            If Page.IsPostBack = False Then

                If MyGridDataGet() = False Then
                    Exit Sub
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Reads every category with spCategoryGetAll into a DataSet, sorts its default view by
    ''' litSortField and binds it to the grid. Returns True only when the bind is reached; on any
    ''' failure it leaves an error in litErrMessage and returns False, and callers simply stop.
    ''' </summary>
    Private Function MyGridDataGet() As Boolean
        Dim blnSuccess As Boolean = False

        Dim MyLocation As String = gTitleText & ":MyGridDataGet()"


        Dim strSqlConnect As String
        Dim strSqlCommand As String = "exec spCategoryGetAll"
        Dim MyDataSet As New DataSet
        Dim DV As New DataView
        ' When the connection string cannot be obtained, the function leaves without touching the
        ' grid and returns False.
        If vbGeneral.ConnectionStringGet(strSqlConnect, litErrMessage, gTitleText) = False Then
            Exit Function
        Else
            Dim MyAdapter As SqlDataAdapter
            Dim myConnect As New SqlConnection
            'assign Connection String
            myConnect.ConnectionString = strSqlConnect
            'get command string

            Try
                myConnect.Open()
                MyAdapter = New SqlDataAdapter(strSqlCommand, myConnect)
                MyAdapter.Fill(MyDataSet, "dsMyData")
            Catch myException As SqlException
                ' Numbers from 50000 upward are user-defined errors raised by the stored
                ' procedures, so their text is shown as is; lower numbers are system errors and
                ' are shown with their number and the location, for reporting.
                If myException.Number >= 50000 Then
                    ' This is a database error message e.g. PK error
                    litErrMessage.Text = myException.Message
                Else
                    litErrMessage.Text = "SQL ERROR: " & myException.Number.ToString & "<br>" & myException.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & MyLocation
                End If
                ' Exit Function returns False, because blnSuccess is still False.
                myConnect.Close()
                ' This catch closes the connection itself because this Try has no Finally block.
                Exit Function
            Catch myException As Exception
                litErrMessage.Text = "ERROR: " & myException.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & MyLocation
                myConnect.Close()
                Exit Function
            End Try

            Try
                ' Fails if the fill produced no table named dsMyData; the page index is then reset
                ' so that the next bind starts on the first page.
                DV = MyDataSet.Tables("dsMyData").DefaultView
            Catch myException As Exception
                litErrMessage.Text = "ERROR: " & myException.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & MyLocation
                dgMyGrid.CurrentPageIndex = 0
                Exit Function
            Finally
                'Dispose object
                If Not myConnect Is Nothing Then myConnect.Close()
            End Try

            ' The sort is reapplied on every rebind because the data is fetched fresh each time;
            ' the expression comes from the clicked column's SortExpression and sorts ascending
            ' unless the expression says otherwise.
            Dim sortCol As String = litSortField.Text
            If sortCol <> "" Then DV.Sort = sortCol

            dgMyGrid.DataSource = DV
            dgMyGrid.DataBind()

            blnSuccess = True

        End If

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Stores the clicked column's sort expression and returns to the first page before rebinding,
    ''' so the new order is seen from its top. Refused while an edit or add row is open, because
    ''' rebinding would discard the unsaved entry.
    ''' </summary>
    Protected Sub dgMyGrid_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles dgMyGrid.SortCommand

        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the update before continuing!!!"
            Exit Sub
        End If

        litErrMessage.Text = ""
        litSortField.Text = e.SortExpression
        dgMyGrid.CurrentPageIndex = 0

        If MyGridDataGet() = False Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Puts the clicked row into edit mode and raises litUpdateFlag, so that other actions are
    ''' refused until Update or Cancel runs.
    ''' </summary>
    Protected Sub dgMyGrid_Edit(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.EditCommand
        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the update before continuing!!!"
            Exit Sub
        End If

        litUpdateFlag.Text = "Y"
        litErrMessage.Text = ""

        ' ItemIndex is the row's position on the current page, the same index that EditItemIndex
        ' expects, so the row is still in edit mode after the rebind.
        dgMyGrid.EditItemIndex = E.Item.ItemIndex
        If MyGridDataGet() = False Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Runs for every row as it is bound. The type check skips header, footer and edit rows, so
    ''' only display rows get the delete confirmation and the hover colours.
    ''' </summary>
    Protected Sub dgMyGrid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgMyGrid.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim deleteButton As ImageButton
            ' The first cell must contain an image button with ID butDelete. When getconfirm
            ' returns false, the click does not post back and no delete runs.
            deleteButton = DirectCast(e.Item.Cells(0).FindControl("butDelete"), ImageButton)
            'Add the confirmation method with Client-side onClick Events
            deleteButton.Attributes.Add("onclick", "return getconfirm();")

            '---highlights the grid line once mouse is over the grid line----
            If e.Item.ItemType = ListItemType.Item Then
                ' Both row types share the hover colours; only the mouse-out colours differ,
                ' restoring each type's own background so that alternating rows keep their
                ' banding.
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='#dcdcea';this.style.color='#003366'")
                e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='#EEEEEE';this.style.color='navy'")
            Else
                ' alt item...
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='#dcdcea';this.style.color='#003366'")
                e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='Gainsboro';this.style.color='navy'")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Deletes the category whose grid key belongs to the clicked row through spCategoryDel, then
    ''' rebinds. An error does not leave this handler: Exit Try falls through to the rebind, so the
    ''' message shows above the reloaded list.
    ''' </summary>
    Protected Sub dgMyGrid_Delete(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.DeleteCommand

        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the update before continuing!!!"
            Exit Sub
        End If

        litErrMessage.Text = ""

        Dim MyLocation As String = gTitleText & ":dgMyGrid_Delete()"

        Dim strSqlConnect As String
        Dim strSqlCommand As String = "spCategoryDel"
        If vbGeneral.ConnectionStringGet(strSqlConnect, litErrMessage, gTitleText) = False Then
            Exit Sub
        End If

        Dim myConnect As New SqlConnection
        Dim myCommand As New SqlCommand
        'assign Connection String
        myConnect.ConnectionString = strSqlConnect
        'get command string

        Try
            myConnect.Open()
            With myCommand
                .Connection = myConnect
                .CommandText = strSqlCommand
                .CommandType = CommandType.StoredProcedure

                '---------------------- Declare Parameters ----------------------
                Dim MyParameter As SqlParameter

                MyParameter = New SqlParameter("@CategoryId", SqlDbType.Int)
                ' DataKeys is indexed by position on the current page, matching E.Item.ItemIndex,
                ' and gives that row's key value.
                MyParameter.Value = dgMyGrid.DataKeys(E.Item.ItemIndex)
                .Parameters.Add(MyParameter)

                '----------------------------------------------------------------

                .ExecuteNonQuery()
            End With

        Catch myException As SqlException
            ' Only exactly 50000 is shown as a plain message here, whereas MyGridDataGet treats
            ' every number from 50000 upward that way.
            If myException.Number = 50000 Then
                ' This is a database error message e.g. PK error
                litErrMessage.Text = myException.Message
            Else
                litErrMessage.Text = "SQL ERROR: " & myException.Number.ToString & "<br>" & myException.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & MyLocation
            End If
            Exit Try
        Catch myException As Exception
            litErrMessage.Text = "ERROR: " & myException.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & MyLocation
            Exit Try
        Finally
            'Dispose object
            If Not myCommand.Connection Is Nothing Then myCommand.Connection.Close()
            If Not myConnect Is Nothing Then myConnect.Close()
        End Try

        ' Returns to the first page if the current index is past the last page the grid knows of,
        ' since binding with an index beyond the page count raises an error. Example: with
        ' PageCount 2 the last index is 1, so an index of 2 is reset to 0.
        If dgMyGrid.CurrentPageIndex > dgMyGrid.PageCount - 1 Then
            dgMyGrid.CurrentPageIndex = 0
        End If

        'update datagrid
        If MyGridDataGet() = False Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Saves the edited description and default flag through spCategorySet. On error it exits with
    ''' the row still in edit mode and litUpdateFlag still "Y", so the user can correct the entry;
    ''' Finally still closes the connection.
    ''' </summary>
    Protected Sub dgMyGrid_Update(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.UpdateCommand

        litErrMessage.Text = ""
        Dim MyLocation As String = gTitleText & ":dgMyGrid_Update()"

        Dim strSqlConnect As String
        Dim strSqlCommand As String = "spCategorySet"
        If vbGeneral.ConnectionStringGet(strSqlConnect, litErrMessage, gTitleText) = False Then
            Exit Sub
        End If

        Dim myConnect As New SqlConnection
        Dim myCommand As New SqlCommand
        'assign Connection String
        myConnect.ConnectionString = strSqlConnect
        'get command string

        Try
            myConnect.Open()
            With myCommand
                .Connection = myConnect
                .CommandText = strSqlCommand
                .CommandType = CommandType.StoredProcedure

                '---------------------- Declare Parameters ----------------------
                Dim MyParameter As SqlParameter

                MyParameter = New SqlParameter("@CategoryId", SqlDbType.Int)
                MyParameter.Value = dgMyGrid.DataKeys(E.Item.ItemIndex)
                .Parameters.Add(MyParameter)

                ' The description is sent as VarChar(100), taken from the textbox
                ' edit_CategoryDescrip in the row being edited.
                MyParameter = New SqlParameter("@CategoryDescrip", SqlDbType.VarChar, 100)
                Dim MyTextBox As TextBox = DirectCast(E.Item.FindControl("edit_CategoryDescrip"), TextBox)
                MyParameter.Value = MyTextBox.Text
                .Parameters.Add(MyParameter)

                ' The Bit parameter is given the strings "true" or "false", which are converted to
                ' a bit value when the command runs.
                MyParameter = New SqlParameter("@IsDefault", SqlDbType.Bit)
                Dim MyCheckBox As CheckBox = DirectCast(E.Item.FindControl("edit_IsDefault"), CheckBox)
                If MyCheckBox.Checked = True Then
                    MyParameter.Value = "true"
                Else
                    MyParameter.Value = "false"
                End If
                .Parameters.Add(MyParameter)


                '----------------------------------------------------------------

                .ExecuteNonQuery()
            End With

        Catch myException As SqlException
            If myException.Number = 50000 Then
                ' This is a database error message e.g. PK error
                litErrMessage.Text = myException.Message
            Else
                litErrMessage.Text = "SQL ERROR: " & myException.Number.ToString & "<br>" & myException.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & MyLocation
            End If
            Exit Sub
        Catch myException As Exception
            litErrMessage.Text = "ERROR: " & myException.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & MyLocation
            Exit Sub
        Finally
            'Dispose object
            If Not myCommand.Connection Is Nothing Then myCommand.Connection.Close()
            If Not myConnect Is Nothing Then myConnect.Close()
        End Try

        ' Reached only after a successful save; clearing the flag and setting EditItemIndex to -1
        ' return all rows to display mode before the rebind.
        litUpdateFlag.Text = "N"

        dgMyGrid.EditItemIndex = -1
        'update datagrid
        If MyGridDataGet() = False Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Drops the edit without saving. It clears the flag and the edit index and rebinds, which
    ''' reloads the stored values in place of whatever was typed.
    ''' </summary>
    Protected Sub dgMyGrid_Cancel(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs) Handles dgMyGrid.CancelCommand
        litErrMessage.Text = ""
        litUpdateFlag.Text = "N"
        dgMyGrid.EditItemIndex = -1
        If MyGridDataGet() = False Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Handles the add-row commands by name. AddEdit only reveals the add controls and sets
    ''' litUpdateFlag, AddSave inserts through spCategoryAdd, and AddCancel hides the controls again
    ''' by rebinding; any other command name produces an error message.
    ''' </summary>
    Private Sub dgMyGrid_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgMyGrid.ItemCommand

        litErrMessage.Text = ""

        Dim MyLocation As String = gTitleText & ":dgMyGrid_ItemCommand()"

        '----caters for add ----
        Select Case e.CommandName
            Case "AddEdit" 'add a new row
                If litUpdateFlag.Text = "Y" Then
                    litErrMessage.Text = "Please save or cancel the update before continuing!!!"
                    Exit Sub
                End If
                litUpdateFlag.Text = "Y"

                ' No rebind happens here, so the visibility changes apply to the controls of the
                ' row that raised the command and appear in this response.
                Dim MyImageButton As ImageButton
                MyImageButton = DirectCast(e.Item.FindControl("butAdd"), ImageButton)
                MyImageButton.Visible = False

                MyImageButton = DirectCast(e.Item.FindControl("butAddSave"), ImageButton)
                MyImageButton.Visible = True

                MyImageButton = DirectCast(e.Item.FindControl("butAddCancel"), ImageButton)
                MyImageButton.Visible = True

                Dim MyTextBox As TextBox = DirectCast(e.Item.FindControl("add_CategoryDescrip"), TextBox)
                MyTextBox.Visible = True

                Dim MyCheckBox As CheckBox = DirectCast(e.Item.FindControl("add_IsDefault"), CheckBox)
                MyCheckBox.Visible = True


            ' Rebinding rebuilds every row from its template, which discards the visibility
            ' changes made by AddEdit.
            Case "AddCancel" 'revert to view status...
                litUpdateFlag.Text = "N"
                dgMyGrid.EditItemIndex = -1
                If MyGridDataGet() = False Then
                    Exit Sub
                End If

            ' Reads the same add controls that AddEdit revealed, inserts the row, and on success
            ' clears the flag and rebinds. On error it exits without rebinding, so the entered
            ' values stay on the page to be corrected.
            Case "AddSave" 'save the add row
                Dim strSqlConnect As String
                Dim strSqlCommand As String = "spCategoryAdd"
                If vbGeneral.ConnectionStringGet(strSqlConnect, litErrMessage, gTitleText) = False Then
                    Exit Sub
                End If

                Dim myConnect As New SqlConnection
                Dim myCommand As New SqlCommand
                'assign Connection String
                myConnect.ConnectionString = strSqlConnect
                'get command string

                Try
                    myConnect.Open()
                    With myCommand
                        .Connection = myConnect
                        .CommandText = strSqlCommand
                        .CommandType = CommandType.StoredProcedure

                        '---------------------- Declare Parameters ----------------------
                        Dim MyParameter As SqlParameter

                        MyParameter = New SqlParameter("@CategoryDescrip", SqlDbType.VarChar, 100)
                        Dim MyTextBox As TextBox = DirectCast(e.Item.FindControl("add_CategoryDescrip"), TextBox)
                        MyParameter.Value = MyTextBox.Text
                        .Parameters.Add(MyParameter)

                        MyParameter = New SqlParameter("@IsDefault", SqlDbType.Bit)
                        Dim MyCheckBox As CheckBox = DirectCast(e.Item.FindControl("add_IsDefault"), CheckBox)
                        If MyCheckBox.Checked = True Then
                            MyParameter.Value = "true"
                        Else
                            MyParameter.Value = "false"
                        End If
                        .Parameters.Add(MyParameter)

                        '----------------------------------------------------------------

                        .ExecuteNonQuery()
                    End With

                Catch myException As SqlException
                    If myException.Number = 50000 Then
                        ' This is a database error message e.g. PK error
                        litErrMessage.Text = myException.Message
                    Else
                        litErrMessage.Text = "SQL ERROR: " & myException.Number.ToString & "<br>" & myException.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & MyLocation
                    End If
                    Exit Sub
                Catch myException As Exception
                    litErrMessage.Text = "ERROR: " & myException.Message & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & MyLocation
                    Exit Sub
                Finally
                    'Dispose object
                    If Not myCommand.Connection Is Nothing Then myCommand.Connection.Close()
                    If Not myConnect Is Nothing Then myConnect.Close()
                End Try

                litUpdateFlag.Text = "N"

                dgMyGrid.EditItemIndex = -1
                'update datagrid
                If MyGridDataGet() = False Then
                    Exit Sub
                End If

            Case Else 'error...

                litErrMessage.Text = "ERROR: Unexpected Command Name " & e.CommandName & "<br>Please note down/screenshot this message and report to Administrator<br>Location: " & MyLocation

        End Select


    End Sub

    ''' <summary>
    ''' Sends any request whose session UserId is not above zero to Login.aspx. Response.Redirect
    ''' ends the response there by default, so True is returned only for users with a positive
    ''' UserId.
    ''' </summary>
    Private Function SecurityValidate() As Boolean
        'carries out security validation...
        Dim isOK As Boolean = False

        '-------------check UserId
        If Session("UserId") <= 0 Then
            Response.Redirect("Login.aspx")
        End If
        isOK = True


        '-----success
        SecurityValidate = isOK
    End Function

    ''' <summary>
    ''' Fills the title, the heading and the two-step breadcrumb that leads back to Main.aspx; it
    ''' runs on every request, including postbacks.
    ''' </summary>
    Private Sub LiteralsSet()
        '---------sets the title up in two places---------
        title.InnerText = gTitleText
        litPageName.Text = gTitleText

        '------------- for bottom image branching information
        hlBranchInfo0.NavigateUrl = "Main.aspx"
        hlBranchInfo0.Text = "Main Menu"
        litBranchInfo1.Text = "&nbsp;>&nbsp;"
        hlBranchInfo1.NavigateUrl = "Category.aspx"
        hlBranchInfo1.Text = "Category"
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only when a control's click is wired to it. It leaves for
    ''' the main menu unless an edit or add row is open; in that case it keeps the user here with a
    ''' warning.
    ''' </summary>
    Protected Sub OnButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim MyLocation As String = gTitleText & ": OnButtonClick()"
        litErrMessage.Text = ""

        '--check update flag
        If litUpdateFlag.Text = "Y" Then
            litErrMessage.Text = "Please save or cancel the update before continuing!!!"

            Exit Sub
        End If


        Response.Redirect("Main.aspx")

    End Sub

End Class
