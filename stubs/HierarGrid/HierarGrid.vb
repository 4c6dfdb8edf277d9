' Stand-in for the third-party DBauer.Web.UI.WebControls.HierarGrid: a DataGrid that shows each
' row's child rows through a user control that the page names in TemplateSelection.
Namespace DBauer.Web.UI.WebControls

    Public Class HierarGridTemplateSelectionEventArgs
        Inherits EventArgs
        Public TemplateFilename As String
    End Class

    Public Delegate Sub HierarGridTemplateSelectionEventHandler(ByVal sender As Object, ByVal e As HierarGridTemplateSelectionEventArgs)

    Public Class HierarGrid
        Inherits DataGrid

        Public Event TemplateSelection As HierarGridTemplateSelectionEventHandler

    End Class

End Namespace
