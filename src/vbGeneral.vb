Imports System.ComponentModel

''' <summary>
''' Holds Shared helpers only.
''' </summary>
Public Class vbGeneral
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

   ' Date set to 30-12-2003
   ' See odf  Doc Code 0100 V3.5 General function library.doc

   '********************************************************
   Public Shared Function ConnectionStringGet( _
                          ByRef argConnectionString As String, _
                          ByRef argErrMessage As System.Web.UI.WebControls.Literal, _
                 Optional ByVal argTitleText As String = "Get Connection String") _
                 As Boolean


      'Initialise  
      Dim blRetVal As Boolean = False
      ' For example, the default title gives "Get Connection String:ConnectionStringGet()".
      Dim methodInfo As String = argTitleText & ":ConnectionStringGet()"

      ' Operation Proper
      ' Interun operation proper.
      Try
         ' A missing "ConnString" key returns Nothing without an exception, so the function still
         ' returns True. Callers must check the string.
         argConnectionString = System.Configuration.ConfigurationSettings.AppSettings("ConnString")
      Catch ex As System.Exception
         ' argErrMessage must not be Nothing when this path runs.
         argErrMessage.Text = "ERROR: Failed to get SQL Connection string" & "<br>" & _
               "Please note down/screenshot this message and report to Administrator" & "<br>" & _
               "Location: " & methodInfo ' Short message to user 
         ' The return value was never assigned here, so the function returns False.
         Exit Function
      End Try

      blRetVal = True
      ' True only when reading the setting did not throw.
      ConnectionStringGet = blRetVal
   End Function

End Class
