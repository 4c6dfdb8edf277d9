Public Class Help
    Inherits System.Web.UI.Page

    '*****Class Fields
    Protected WithEvents MyBottomNav As ucBottomNav
    Protected WithEvents MyMenu As ucMenu
    Protected WithEvents litPageName As System.Web.UI.WebControls.Literal
    Protected WithEvents hlBranchInfo0 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents butPageItem1 As System.Web.UI.WebControls.Button
    Protected WithEvents litErrMessage As System.Web.UI.WebControls.Literal
    ' *****Global Variables
    'page title and text message
    Public title As System.Web.UI.HtmlControls.HtmlGenericControl
    Dim gTitleText As String = "Help"

    '*****************************************************
    '***** Class (form) Load Method
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' page setup
        LiteralsSet()

        If Not IsPostBack Then
        End If

    End Sub
    Private Sub LiteralsSet()
        '*****Description: Sets all the page literals to the object properties

        'page title and text message
        title.InnerText = gTitleText
        litPageName.Text = gTitleText
        MyBottomNav.ShowHelpFlag = "0"
        hlBranchInfo0.NavigateUrl = "Help.aspx"
        hlBranchInfo0.Text = "Help"

    End Sub
    '****************************************
    '***** Control Event Handlers
    '****************************************
    Protected Sub OnButtonClick(ByVal sender As System.Object, _
        ByVal e As System.EventArgs)
        '  Called when the OK button is clicked
        Response.Write("<script>window.close();</script>")
    End Sub

End Class
