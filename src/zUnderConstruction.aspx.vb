''' <summary>
''' Shows a placeholder page whose title, heading and breadcrumb link are set on each load, with
''' help hidden, and whose command buttons send the browser back two history entries.
''' </summary>
Public class zUnderConstruction : Inherits System.Web.UI.Page

   Private gTitleText As String = "Under Construcion"

   'Standard Display Name procedure
   Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' Runs before the postback check, so the texts are set again on every request.
      LiteralsSet()
      If Not IsPostBack Then
      End If
   End Sub

   Private Sub LiteralsSet()

      title.InnerText = gTitleText
      litPageName.Text = gTitleText

      MyBottomNav.ShowHelpFlag = "0"
      hlBranchInfo0.NavigateUrl = "zUnderConstruction.aspx"
      hlBranchInfo0.Text = "Dummy Page"


   End Sub

   ' ================================================================
   ' Command Button Click

   Protected Sub OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
      ' The script is written ahead of the page output, so the browser goes back once it loads the
      ' response.
      Response.Write("<script>history.go(-2);</script>")

   End Sub 'Command btn click




End Class
