''' <summary>
''' Builds a customer report and sends it through DataGridToExcel instead of rendering the page.
''' Page_Load checks the session login, sets the title element, fills the dgResultsData grid from
''' spCustomerGetRpt for the session's category, then passes grid, response, title and heading to
''' DataGridToExcel. If loading data fails, the export is skipped.
''' </summary>
Public Class CustomerRpt
    Inherits System.Web.UI.Page

    ' ***** Class Fields
    ' ***** Global Variables
    Protected WithEvents dgResultsData As System.Web.UI.WebControls.DataGrid
    Public title As System.Web.UI.HtmlControls.HtmlGenericControl
    Dim gTitleText As String = "Customer"

    ' *****************************************************
    ' ***** Class (form) Load Method
    ' *****************************************************
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If SecurityValidate() = False Then
            Return
        End If
        LiteralsSet()
        If GridDataGet() = False Then
            Return
        End If

        Dim TitleString As String
        Dim HeadingString As String

        ' With the default value the title becomes "Customer Report".
        TitleString = gTitleText & " Report"
        HeadingString = "Printed by: " & _
             Session("UserName") & _
             "<br>Data as at: " & Now()

        Call DataGridToExcel(dgResultsData, Response, TitleString, HeadingString)
        ' Ends the response so no page markup is appended after the exported output.
        Response.End()

    End Sub
    Private Function SecurityValidate() As Boolean
        Dim RetVal As Boolean = False

        'Must be logged in if this screen has been already launched
        If Session("UserId") <= 0 Then
            ' Redirect with only a URL ends the response, so True is returned only when the user
            ' is logged in.
            Response.Redirect("Login.aspx")
        End If

        RetVal = True

        Return RetVal
    End Function
    Private Sub LiteralsSet()
        title.InnerText = gTitleText

    End Sub
    ' *****************************************************
    ' ***** Data Functions 
    ' *****************************************************
    Private Function GridDataGet() As Boolean
        Dim RetVal As Boolean = False
        Dim Dset As DataSet = New DataSet
        Dim Sql As String
        Dim ConnectionString As String
        Dim myConnection As SqlClient.SqlConnection = Nothing

        Sql = "exec spCustomerGetRpt @CategoryId"

        Try
            ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("ConnString")
            myConnection = New SqlClient.SqlConnection
            myConnection.ConnectionString = ConnectionString

            'start the connection, create adapter. fill dataset
            myConnection.Open()

            Dim myCommand As New SqlClient.SqlDataAdapter(Sql, myConnection)
            ' The category comes from session and is passed as a parameter, not joined into the
            ' SQL text.
            myCommand.SelectCommand.Parameters.AddWithValue("@CategoryId", Session("tempCategoryId"))
            myCommand.Fill(Dset, "MyDataTable1")
        Catch ex As Exception
            ' Any connection or query error yields False, and Finally still closes the connection.
            Return RetVal
        Finally
            If Not (myConnection Is Nothing) Then
                myConnection.Close()
            End If
        End Try

        ' Binding happens only after a successful fill, and the grid shows the dataset's first
        ' table.
        dgResultsData.DataSource = Dset
        dgResultsData.DataBind()
        RetVal = True

        Return RetVal
    End Function

End Class
