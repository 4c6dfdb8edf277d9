''' <summary>
''' Top menu user control. MenuOption chooses which toolbar buttons are shown, so the hosting page
''' must set it before this control's Load runs.
''' </summary>
Public MustInherit Class ucMenu : Inherits System.Web.UI.UserControl
   ''' <summary>
   ''' "0" leaves visibility exactly as the markup sets it. Any value other than "0", "1" or "2"
   ''' shows the error button.
   ''' </summary>
   Public MenuOption As String = "0"
   'Date Time 3-12-2006
   'PURPOSE: initial setup of page
   'CHANGES:
   '1. 15/5/2008 Changed the simple lock to more generic Permission level strategy. 

   Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      'Put user code to initialize the page here
      If Not IsPostBack Then
         ' Set only on the first request. On postback the image URL comes back from view state.
         imgLogo.ImageUrl = "images/" & Session("Logo") 'there must be a better way than this
         'That Error -2146233088 has occured here. Believed to be outdated session variable (Logo when session is expired?)
         MenuDisplay(MenuOption)
      End If
   End Sub

   ''' <summary>
   ''' This only ever turns controls on and never hides them, so the markup must start them hidden.
   ''' </summary>
   Private Sub MenuDisplay(ByVal argMenuOption As String)
      ' 0 nothing, means the menu has been set visible / invisible at the HTML level
      Select Case argMenuOption
         Case "0"
            'Nothing
         Case "1"
            butToolBarTop5.Visible = True
            litToolBarTopSep4.Visible = True
            butToolBarTop4.Visible = True
            litToolBarTopSep3.Visible = True
            butToolBarTop3.Visible = True
         Case "2"
            butToolBarTop5.Visible = True
            litToolBarTopSep4.Visible = True
            butToolBarTop4.Visible = True
            litToolBarTopSep3.Visible = True
            butToolBarTop3.Visible = True
            litToolBarTopSep2.Visible = True
            butToolBarTop2.Visible = True
            litToolBarTopSep1.Visible = True
            butToolBarTop1.Visible = True
            butToolBarMid1.Visible = True
            litToolBarMidSep1.Visible = True
            butToolBarMid2.Visible = True
            litToolBarMidSep2.Visible = True
            butToolBarMid3.Visible = True
            litToolBarMidSep3.Visible = True
            butToolBarMid4.Visible = True
            'Only show most top right buttons when Permission Level is above 1
            If Session("PermissionLvl") > 1 Then
               litToolBarMidSep4.Visible = True
               butToolBarMid5.Visible = True
               litToolBarMidSep5.Visible = True
               butToolBarMid6.Visible = True
            End If
            ' Only option "2" fills the info literals. Other options keep the markup text.
            MenuLiteralsSet()

         ' A wrong option still renders. The button's tooltip names the unexpected value.
         Case Else
            'Button used to display error handling.
            butToolBarTop5.Visible = True
            butToolBarTop5.Text = "????"
            butToolBarTop5.Attributes.Add("title", "Unexpected menu option in ucMenu.MenuDisplay: " & argMenuOption)

      End Select
   End Sub

   Public Sub MenuLiteralsSet()
      'Populate above literals with context info
       litSysInfo1.Text = "User: " & Session("UserName")
       litSysInfo2.Text = "Login: " & Session("LoginAt")
       ' "MM" gives a two-digit month, for example March gives "03".
       litSysInfo3.Text = "Current Month: " & Format(Now(), "MM")
       litSysInfo4.Text = Application("UsersOnLine") & " user(s) online"
   End Sub

   ' Command btn click
   Protected Sub OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
      Dim stCmdBtn As String
      ' Late-bound, so the sender must expose CommandArgument, such as a Button. Otherwise this
      ' fails at run time.
      stCmdBtn = sender.CommandArgument

      ' Codes that are not listed fall through and do nothing.
      Select Case stCmdBtn
         'id Logout
         Case "11"
            ' The session is reset to defaults, not abandoned, so later pages read 0, "-none-" and
            ' the blank logo.
            Session("PermissionLvl") = 0 'security issue
            Session("UserId") = 0
            Session("Logo") = "LogoBlank.gif"
            Session("UserName") = "-none-"
            Session("LoginAt") = ""
            Session("tempCustomerId") = 0
            Session("tempCategoryId") = 0
            Response.Redirect("Login.aspx")

         Case "12" ' Not defines
            Response.Redirect("zUnderConstruction.aspx")

         Case "13" 'Not defined
            Response.Redirect("zUnderConstruction.aspx")

         Case "14" 'About
            Response.Redirect("About.aspx")

         Case "15" 'Help
            ' The script is written ahead of the page output, and the page still renders normally.
            ' Browsers without window.showHelp get a stand-in that opens the page in a new window.
            Response.Write("<script>if (!window.showHelp) { window.showHelp = function (url) { window.open(url, '_blank'); }; }</script>")
            Response.Write("<script>window.showHelp('Help.aspx');</script>")

         Case "21"
            Response.Redirect("Main.aspx")
         Case "22"
            Response.Redirect("Customer.aspx")
         Case "23"
            Response.Redirect("Category.aspx")
         Case "24"
            Response.Redirect("Lookup.aspx")

         Case "25" 'Not defined
            Response.Redirect("zUnderConstruction.aspx")
         Case "26" 'Not defined
            Response.Redirect("zUnderConstruction.aspx")


      End Select

   End Sub

End Class
