Imports System.Data.SqlClient

''' <summary>
''' Report designer page. It shows the placeholder title and the same under-construction link.
''' </summary>
Public Class vbDesign : Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
#End Region

   Private gTitleText As String = "Under Construcion"

   'Standard Display Name procedure
   Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' Runs before the postback check, so titles refresh on every request.
      LiteralsSet()
      If Not IsPostBack Then
      End If
   End Sub

   Private Sub LiteralsSet()

      title.InnerText = gTitleText
      litPageName.Text = gTitleText

      MyBottomNav.ShowHelpFlag = "0"
      ' Points to the placeholder page, not to a report page.
      hlBranchInfo0.NavigateUrl = "zUnderConstruction.aspx"
      hlBranchInfo0.Text = "Dummy Page"


   End Sub

End Class
