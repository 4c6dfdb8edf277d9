Option Strict On
Option Explicit On

Imports System.Web.UI.HtmlControls
Public MustInherit Class ucBottomNav
    Inherits System.Web.UI.UserControl
    Protected WithEvents hlHelpLink As System.Web.UI.WebControls.HyperLink
    Protected WithEvents litLoadedAt As System.Web.UI.WebControls.Literal
    Protected WithEvents hlAboutLink As System.Web.UI.WebControls.HyperLink

    Public ShowHelpFlag As String = "0"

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LiteralsSet()
    End Sub


    Private Sub LiteralsSet()
        ' Uses the server's local time: hour without leading zero, AM/PM, day, short month name,
        ' four-digit year.
        litLoadedAt.Text = Format(Now(), "h:mm tt - d MMM yyyy")
        ' Only "1" shows the links. Any other value leaves their visibility as the markup sets it.
        If ShowHelpFlag = "1" Then
            hlHelpLink.Visible = True
            hlAboutLink.Visible = True
        End If

    End Sub


End Class
