' Stand-in for ComponentOne's C1FlexGrid (C1.Win.C1FlexGrid), which can't be had here: only the
' members that the project calls, written from its callers.
Namespace C1.Win.C1FlexGrid

    ''' <summary>A control that a grid cell hosts as its editor.</summary>
    Public Interface IC1EmbeddedEditor
        Function C1EditorFormat(ByVal value As Object, ByVal mask As String) As String
        Function C1EditorGetStyle() As System.Drawing.Design.UITypeEditorEditStyle
        Function C1EditorGetValue() As Object
        Sub C1EditorInitialize(ByVal value As Object, ByVal editorAttributes As System.Collections.IDictionary)
        Function C1EditorKeyDownFinishEdit(ByVal e As KeyEventArgs) As Boolean
        Sub C1EditorUpdateBounds(ByVal rc As Rectangle)
        Function C1EditorValueIsValid() As Boolean
    End Interface

    ''' <summary>The grid control.</summary>
    Public Class C1FlexGrid
        Inherits Control
    End Class

End Namespace
