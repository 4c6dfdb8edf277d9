' Stand-in for the third-party DBauer.Web.UI.WebControls.HierarGrid: a DataGrid that shows each
' row's child rows through a user control that the page names in TemplateSelection.
Namespace DBauer.Web.UI.WebControls

    Public Class HierarGridTemplateSelectionEventArgs
        Inherits EventArgs
        Public TemplateFilename As String
    End Class

    Public Delegate Sub HierarGridTemplateSelectionEventHandler(ByVal sender As Object, ByVal e As HierarGridTemplateSelectionEventArgs)

    ''' <summary>
    ''' Bound to a DataView whose table has child relations, the grid adds beneath each data row a
    ''' row of its own holding the template, bound to a DataSet of that row's child rows (one table
    ''' per relation, named after the child table). The added rows carry IDs of their own and are
    ''' rebuilt empty on postback, so the DataGrid's rows keep their IDs and view state.
    ''' </summary>
    Public Class HierarGrid
        Inherits DataGrid

        Public Event TemplateSelection As HierarGridTemplateSelectionEventHandler

        Protected Overrides Sub OnItemDataBound(ByVal e As DataGridItemEventArgs)
            MyBase.OnItemDataBound(e)
            Dim View As DataRowView = TryCast(e.Item.DataItem, DataRowView)
            If View Is Nothing Then Return
            Dim Args As New HierarGridTemplateSelectionEventArgs
            RaiseEvent TemplateSelection(Me, Args)
            Dim Children As New DataSet
            For Each Relation As DataRelation In View.Row.Table.ChildRelations
                Dim Table As DataTable = Relation.ChildTable.Clone()
                For Each Row As DataRow In View.Row.GetChildRows(Relation)
                    Table.ImportRow(Row)
                Next
                Children.Tables.Add(Table)
            Next
            Dim Child As DataGridItem = AddChildRow(e.Item)
            ' The caller writes the path with backslashes, single or doubled.
            Child.Cells(0).Controls.Add(Page.LoadControl(Args.TemplateFilename.Replace("\\", "/").Replace("\", "/")))
            Child.DataItem = Children
            Child.DataBind()
        End Sub

        Protected Overrides Sub CreateControlHierarchy(ByVal useDataSource As Boolean)
            MyBase.CreateControlHierarchy(useDataSource)
            If useDataSource OrElse Controls.Count = 0 Then Return
            Dim Rows As TableRowCollection = CType(Controls(0), Table).Rows
            For Index As Integer = Rows.Count - 1 To 0 Step -1
                If CType(Rows(Index), DataGridItem).ItemIndex >= 0 Then AddChildRow(CType(Rows(Index), DataGridItem))
            Next
        End Sub

        Private Function AddChildRow(ByVal Item As DataGridItem) As DataGridItem
            Dim Child As New DataGridItem(Item.ItemIndex, Item.DataSetIndex, ListItemType.Separator)
            Child.ID = "Child" & Item.ItemIndex
            Child.Cells.Add(New TableCell)
            For Each Column As DataGridColumn In Columns
                If Column.Visible Then Child.Cells(0).ColumnSpan += 1
            Next
            Dim Rows As TableRowCollection = CType(Item.Parent, Table).Rows
            Rows.AddAt(Rows.GetRowIndex(Item) + 1, Child)
            Return Child
        End Function

    End Class

End Namespace
