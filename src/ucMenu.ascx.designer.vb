Option Strict On
Option Explicit On


Partial Public Class ucMenu

    '''<summary>
    '''imgLogo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgLogo As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''butToolBarTop1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butToolBarTop1 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''litToolBarTopSep1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litToolBarTopSep1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''butToolBarTop2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butToolBarTop2 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''litToolBarTopSep2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litToolBarTopSep2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''butToolBarTop3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butToolBarTop3 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''litToolBarTopSep3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litToolBarTopSep3 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''butToolBarTop4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butToolBarTop4 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''litToolBarTopSep4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litToolBarTopSep4 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''butToolBarTop5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butToolBarTop5 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''litSysInfo1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litSysInfo1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litSysInfo2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litSysInfo2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litSysInfo3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litSysInfo3 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litSysInfo4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litSysInfo4 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litSysInfo5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litSysInfo5 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''butToolBarMid1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butToolBarMid1 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''litToolBarMidSep1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litToolBarMidSep1 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''butToolBarMid2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butToolBarMid2 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''litToolBarMidSep2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litToolBarMidSep2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''butToolBarMid3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butToolBarMid3 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''litToolBarMidSep3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litToolBarMidSep3 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''butToolBarMid4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butToolBarMid4 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''litToolBarMidSep4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litToolBarMidSep4 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''butToolBarMid5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butToolBarMid5 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''litToolBarMidSep5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litToolBarMidSep5 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''butToolBarMid6 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents butToolBarMid6 As Global.System.Web.UI.WebControls.Button
End Class
