''' <summary>
''' Main menu page. On each load it checks the login state held in Session, hides the fifth menu row
''' for users below permission level 2, and fills in the title and breadcrumb text. OnButtonClick
''' reads the clicked control's CommandArgument and either redirects to another page or signs the
''' user out. The Session keys UserId and PermissionLvl tie it to the login page, which sets them.
''' </summary>
Public Class Main
    Inherits System.Web.UI.Page
    Protected WithEvents litPageName As System.Web.UI.WebControls.Literal
    Protected WithEvents MyBottomNav As ucBottomNav
    Protected WithEvents tblMain As System.Web.UI.WebControls.Table
    Protected WithEvents MyMenu As ucMenu
    Protected WithEvents trMenuRow1 As System.Web.UI.WebControls.TableRow
    Protected WithEvents hlBranchInfo0 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents trMenuRow2 As System.Web.UI.WebControls.TableRow
    Protected WithEvents litErrMessage As System.Web.UI.WebControls.Literal
    Protected WithEvents trMenuRow3 As System.Web.UI.WebControls.TableRow
    Protected WithEvents trMenuRow4 As System.Web.UI.WebControls.TableRow
    Protected WithEvents trMenuRow5 As System.Web.UI.WebControls.TableRow
    Protected WithEvents litLoadedAt As System.Web.UI.WebControls.Literal
    Protected WithEvents imgLogo As System.Web.UI.WebControls.Image
    Public title As System.Web.UI.HtmlControls.HtmlGenericControl

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object


    'Declare CONSTANTs or Global Variables
    Private gTitleText As String = "Main Menu"  ' Label title of this pade


#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If SecurityValidate() = False Then Exit Sub

        ' Runs on every request, postbacks included, so the title and breadcrumb are set again
        ' after a button click.
        LiteralsSet()

        If IsPostBack = True Then Exit Sub
    End Sub




    Private Function SecurityValidate() As Boolean
        SecurityValidate = False

        'Check whether User has logged in
        If Session("UserId") <= 0 Then
            ' Response.Redirect with only a URL ends the response, so nothing after this runs for
            ' a user who is not logged in. Under late binding a missing UserId compares as zero,
            ' so it redirects too.
            Response.Redirect("Login.aspx")
        End If


        'Check whether User at least have Read access to ME
        If Session("PermissionLvl") < 2 Then
            ' With PermissionLvl 1 the row is hidden; with 2 or more it keeps its markup
            ' visibility.
            trMenuRow5.Visible = False
        End If

        SecurityValidate = True
    End Function


    Private Sub LiteralsSet()
        title.InnerText = gTitleText
        litPageName.Text = gTitleText

        ' The breadcrumb links back to this same page.
        hlBranchInfo0.NavigateUrl = "Main.aspx"
        hlBranchInfo0.Text = "Main Menu"
    End Sub


    '****************************************************************************************************************
    ' BUTTON Click action 
    '****************************************************************************************************************
    Protected Sub OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Yields "Main Menu:OnButtonClick()" and is shown in the error text so a reported message
        ' points here.
        Dim lsLocation As String = gTitleText & ":OnButtonClick()"
        Dim lsButtonCmd As String


        ' Cleared first so only an error from this click is displayed.
        litErrMessage.Text = ""
        ' Late-bound lookup: sender must expose CommandArgument, for example a Button, or this
        ' call fails at run time.
        lsButtonCmd = sender.CommandArgument
        Select Case lsButtonCmd
            Case "101"
                Response.Redirect("Customer.aspx")
            Case "102"
                Response.Redirect("Category.aspx")
            Case "103"
                Response.Redirect("Lookup.aspx")
            Case "104"
                ' Each login key is reset before abandoning the session, so the login check sees
                ' zero on the next request.
                Session("UserId") = 0
                Session("PermissionLvl") = 0
                Session("UserName") = ""
                Session("Logo") = ""
                Session("LoginAt") = ""
                Session.Abandon()
                Response.Redirect("Login.aspx")
            Case "105"

            Case Else
                litErrMessage.Text &= "ERROR: Unexpected button argument: " & lsButtonCmd & "<br>" & _
                    "Please note down/screenshot this message and report to Administrator<br>" & _
                    "Location: " & lsLocation
                Exit Sub
        End Select
    End Sub

    '****************************************************************************************************************
End Class
