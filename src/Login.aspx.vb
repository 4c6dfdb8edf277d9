Public Class Login
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    '*****Class Fields
    Protected WithEvents litPageName As System.Web.UI.WebControls.Literal
    Protected WithEvents litErrMessage As System.Web.UI.WebControls.Literal
    Protected WithEvents hlBranchInfo0 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents MyMenu As ucMenu
    Protected WithEvents litAttemptCount As System.Web.UI.WebControls.Literal
    Protected WithEvents butLogin As System.Web.UI.WebControls.Button
    Protected WithEvents MyBottomNav As ucBottomNav
    Protected WithEvents txbUId As System.Web.UI.WebControls.TextBox
    '*****Global Variables
    'page title and text message
    Public title As System.Web.UI.HtmlControls.HtmlGenericControl
    Dim gTitleText As String = "Login"

    '*****************************************************
    '***** Class (form) Load Method
    '*****Description: Saves logon data, and redirects to start page.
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
        hlBranchInfo0.NavigateUrl = "Login.aspx"
        hlBranchInfo0.Text = "Login"

    End Sub
    Protected Sub butLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butLogin.Click
        ' error check

        litErrMessage.Text = ""
        Dim ErrCount As Integer = 0
        Dim UserId As Integer = 0

        ErrCount = CInt(litAttemptCount.Text) + 1
        Dim gstrReturn As String
        Dim cUserId As String
        cUserId = Trim(txbUId.Text)
        ' Testing the Username Length
        If (Len(cUserId) < 4) Then
            gstrReturn = "User Name cannot be blank, and must be between 4 and 25 characters long." _
                & "<br>Please enter a valid user ID."
            LoginError(gstrReturn, ErrCount)
            Return
        End If

        UserId = 1
        ' Username does not exist in the database 
        If (UserId <= 0) Then
            LoginError("Invalid User ID and/or password.<br>Please try again.", ErrCount)
            Return
        End If

        If LoginDetailsGetSave(UserId) = False Then
            Return
        End If

        'ultimate: on success go to main menu
        If Session("PermissionLvl") < 2 Then
            Response.Redirect("Main.aspx")
        End If
    End Sub
    Private Function LoginDetailsGetSave(ByVal argUserId As String) As Boolean
        '*****Description: Saves logon-specific data
        Dim RetVal As Boolean = False

        'for testing only, status will vary
        Session("UserId") = argUserId
        Session("PermissionLvl") = 1
        Session("UserName") = Trim(txbUId.Text)
        Session("Logo") = "LogoAcme.gif"
        Session("LoginAt") = Format(Now(), "h:mm tt")

        RetVal = True

        Return RetVal
    End Function

    Private Sub LoginError(ByVal argErrString As String, ByVal argErrCount As Integer)
        ' *****Description: Generic login error reporting

        ' record that we had an error, generate messages
        If argErrCount < 4 Then
            litErrMessage.Text = argErrString
            litAttemptCount.Text = CStr(argErrCount)
        Else
            Response.Redirect("Login.aspx")
        End If

    End Sub


End Class
