''' <summary>
''' Has no server-side behaviour, and its content comes from markup only.
''' </summary>
Public MustInherit Class ucTopNav : Inherits System.Web.UI.UserControl

   Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      'Put user code to initialize the page here
   End Sub

End Class
