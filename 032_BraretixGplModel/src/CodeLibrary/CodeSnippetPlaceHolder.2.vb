' Lets a code snippet placeholder act as an IDocument. Its file name is its display name, and Save
' and SaveAs do nothing, so document-handling code can call them without any file being written.
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Compatibility

Namespace CodeLibrary

    Partial Public Class CodeSnippetPlaceHolder
        Inherits CodeSnippet
        Implements IDocument

#Region "Properties"
        ''' -----------------------------------------------------------------------------
        ''' <value>
        ''' 	Gets the file name for the temporary file.
        ''' </value>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public ReadOnly Property FileName() As String Implements IDocument.FileName
            Get
                ' No separate name is stored, so renaming the snippet changes the file name that
                ' IDocument callers see.
                Return Me.DisplayName
            End Get
        End Property
#End Region

#Region "Methods"

        Public Sub Save() Implements IDocument.Save
            'Nothing to do
        End Sub

        ''' <summary>
        ''' The fileName argument is ignored; no path is kept or checked.
        ''' </summary>
        Public Sub SaveAs(ByVal fileName As String) Implements IDocument.SaveAs
            'Nothing to do
        End Sub

#End Region

    End Class

End Namespace
