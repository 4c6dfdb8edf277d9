' Shows the Contact table of a DataSet that belongs to the DataGrid row holding this control. On
' data binding, the container row's data item is taken as that DataSet and the inner grid is bound
' to it. Each bound row then gets mouse scripts that restore the normal or alternating row colour.
Imports System.Web.UI.WebControls

Public MustInherit Class Contact
    Inherits System.Web.UI.UserControl

	Protected WithEvents dgMyGrid As System.Web.UI.WebControls.DataGrid
	
	Private Sub Contact_DataBind(ByVal sender As Object, ByVal e As System.EventArgs) _
	Handles MyBase.DataBinding
		Dim item As DataGridItem
		Dim source As DataSet
		' The control must sit inside a DataGrid item, or this cast throws.
		item = CType(Me.BindingContainer, DataGridItem)
		source = CType(item.DataItem, DataSet)
		dgMyGrid.DataSource = source
		dgMyGrid.DataMember = "Contact"
		dgMyGrid.DataBind()
	End Sub
	
	Protected Sub dgMyGrid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgMyGrid.ItemDataBound
        ' Header, footer and other row types get no highlight scripts.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If e.Item.ItemType = ListItemType.Item Then
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='#dcdcea';this.style.color='mediumblue'")
                e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='#EEEEEE';this.style.color='navy'")
            Else
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='#dcdcea';this.style.color='mediumblue'")
                e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='Gainsboro';this.style.color='navy'")
            End If
        End If
	End Sub
	
End Class
