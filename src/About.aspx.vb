''' <summary>
''' Shows a fixed About page. On every load, postbacks included, one title string fills both the
''' page title and the heading literal, and the bottom navigation and left-nav link are set. The
''' button handler sends the user to Main.aspx.
''' </summary>
Public Class About
    Inherits System.Web.UI.Page
    Protected WithEvents litPageName As System.Web.UI.WebControls.Literal

    Protected WithEvents MyBottomNav As ucBottomNav
    Protected WithEvents MyMenu As ucMenu
    Protected WithEvents hlBranchInfo0 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents litErrMessage As System.Web.UI.WebControls.Literal

    Protected WithEvents butPageItem1 As System.Web.UI.WebControls.Button

    Public title As System.Web.UI.HtmlControls.HtmlGenericControl

    Private gTitleText As String = "About This Application"

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This runs before the postback check, so the literals are set again on every postback as
        ' well.
        Call LiteralsSet()
        If Not (IsPostBack) Then

        End If

    End Sub

    Private Sub LiteralsSet()

        title.InnerText = gTitleText
        litPageName.Text = gTitleText
        ' The flag is given as the string "0" rather than as a number.
        MyBottomNav.ShowHelpFlag = "0"
        'LeftNav 
        hlBranchInfo0.NavigateUrl = "About.aspx"
        hlBranchInfo0.Text = "About"

    End Sub

    Protected Sub OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Any click routed to this handler goes to Main.aspx, whichever button raised it.
        Response.Redirect("Main.aspx")
    End Sub
End Class
