Imports System.ComponentModel

''' <summary>
''' The export is Shared, so no instance of this component is needed.
''' </summary>
Public Class vbDataGridToExcel
   Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

   Public Sub New(ByVal Container As System.ComponentModel.IContainer)
      MyClass.New()

      'Required for Windows.Forms Class Composition Designer support
      Container.Add(Me)
   End Sub

   Public Sub New()
      MyBase.New()

      'This call is required by the Component Designer.
      InitializeComponent()

      'Add any initialization after the InitializeComponent() call

   End Sub

   'Component overrides dispose to clean up the component list.
   Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
         If Not (components Is Nothing) Then
            components.Dispose()
         End If
      End If
      MyBase.Dispose(disposing)
   End Sub

   'Required by the Component Designer
   Private components As System.ComponentModel.IContainer

   'NOTE: The following procedure is required by the Component Designer
   'It can be modified using the Component Designer.
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      components = New System.ComponentModel.Container
   End Sub
#End Region


   ''' <summary>
   ''' Writes the grid as HTML with an Excel content type. The grid's data source must already be
   ''' set because DataBind runs here. Header and subhead are inserted as raw markup.
   ''' </summary>
   Public Shared Sub DataGridToExcel(ByVal dgExport As System.Web.UI.WebControls.DataGrid, ByVal response As System.Web.HttpResponse, Optional ByVal argHeader As String = "", Optional ByVal argSubHead As String = "")

      Dim tw As New System.IO.StringWriter
      Dim hw As New System.Web.UI.HtmlTextWriter(tw)
      Dim dg As New System.Web.UI.WebControls.DataGrid


      response.Clear()
      response.Charset = ""
      response.ContentType = "application/vnd.ms-excel"

      ' Styles are applied to the caller's own grid, not to a copy.
      dg = dgExport
      dg.GridLines = System.Web.UI.WebControls.GridLines.None


      dg.HeaderStyle.Font.Bold = True
      dg.HeaderStyle.ForeColor = Drawing.Color.Black
      dg.ItemStyle.ForeColor = Drawing.Color.Black
      dg.DataBind()
      ' Rendered into a buffer first so the output order is header, subhead, grid.
      dg.RenderControl(hw)

      response.Write("<h4>" & argHeader & "</h4>")
      response.Write("<b>" & argSubHead & "</b>")

      response.Write(tw.ToString())

      response.Write("-- end of report --")
      ' Ends the response so no page markup follows the report. It raises ThreadAbortException.
      response.End()
   End Sub

End Class
