Option Strict On
Option Explicit On


Partial Public Class zUnderConstruction

    '''<summary>
    '''title control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public title As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''litPageName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litPageName As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''MyBottomNav control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyBottomNav As Global.TfsDemo.ucBottomNav

    '''<summary>
    '''MyMenu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MyMenu As Global.TfsDemo.ucMenu

    '''<summary>
    '''hlBranchInfo0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlBranchInfo0 As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''litErrMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litErrMessage As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''butPageItem1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butPageItem1 As Global.System.Web.UI.WebControls.Button
End Class
