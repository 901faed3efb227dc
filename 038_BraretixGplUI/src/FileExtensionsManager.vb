Imports Braretix.Gpl.Info.Odm

''' <summary>
''' Singleton responsible for managing file extensions
''' </summary>
Public NotInheritable Class FileExtensionsManager

#Region "Private Shared Members"

    ''' <summary>
    ''' The shared file extensions manager.
    ''' </summary>
    Private Shared m_FileExtensionsManager As FileExtensionsManager

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Ensure you cannot call the constructor from another class.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region "Public Shared Methods"

    ''' <summary>
    ''' Gets the singleton file extensions manager.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As FileExtensionsManager
        Get
            ' Created on first access. Every later call returns the same instance.
            If m_FileExtensionsManager Is Nothing Then
                m_FileExtensionsManager = New FileExtensionsManager
            End If
            Return m_FileExtensionsManager
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Gets the list of valid project open extensions.
    ''' </summary>
    ''' <returns>A list of extensions.</returns>
    Public Function GetProjectOpenExtensions() As List(Of String)
        ' A new list is built on every call, so callers may change it without affecting later
        ' calls.
        Return GetExtensions(OdmInfo.ProjectOpenExtensions)
    End Function

    ''' <summary>
    ''' Gets the list of valid project open extensions formatted for file filter usage.
    ''' </summary>
    ''' <returns>A string.</returns>
    Public Function GetFormattedProjectOpenExtensions() As String
        Return Me.GetFormattedExtensions(Me.GetProjectOpenExtensions)
    End Function

    ''' <summary>
    ''' Indicates if the specified string is a valid project open extension.
    ''' </summary>
    ''' <param name="extension">The extension.</param>
    ''' <returns>True if the extension is a valid project open extension, false otherwise.</returns>
    Public Function IsProjectOpenExtension(ByVal extension As String) As String
        Return Me.IsValidExtension(extension, Me.GetProjectOpenExtensions)
    End Function

    ''' <summary>
    ''' Gets the list of valid code snippet open extensions.
    ''' </summary>
    ''' <returns>A list of extensions.</returns>
    Public Function GetCodeSnippetOpenExtensions() As List(Of String)
        Return GetExtensions(OdmInfo.CodeSnippetOpenExtensions)
    End Function

    ''' <summary>
    ''' Gets the list of valid code snippet open extensions formatted for file filter usage.
    ''' </summary>
    ''' <returns>A string.</returns>
    Public Function GetFormattedCodeSnippetOpenExtensions() As String
        Return Me.GetFormattedExtensions(Me.GetCodeSnippetOpenExtensions)
    End Function

    ''' <summary>
    ''' Indicates if the specified string is a valid Code Snippet open extension.
    ''' </summary>
    ''' <param name="extension">The extension.</param>
    ''' <returns>True if the extension is a valid Code Snippet open extension, false otherwise.</returns>
    Public Function IsCodeSnippetOpenExtension(ByVal extension As String) As String
        Return Me.IsValidExtension(extension, Me.GetCodeSnippetOpenExtensions)
    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Gets the list of extensions from the specified string.
    ''' </summary>
    ''' <param name="extensionDefinitions">The extension definitions.</param>
    ''' <returns>A list of extensions.</returns>
    Private Function GetExtensions(ByVal extensionDefinitions As String) As List(Of String)
        Dim result As List(Of String) = New List(Of String)
        ' Split keeps empty entries and does not trim or lower-case them. For example ".a;.b"
        ' gives ".a" and ".b", and a trailing ';' adds an empty entry.
        Dim odmExtensions As String() = extensionDefinitions.Split(";"c)
        For index As Integer = 0 To odmExtensions.Length - 1
            result.Add(odmExtensions(index))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Gets the list of extensions formatted for file filter usage.
    ''' </summary>
    ''' <param name="extensions">The extensions.</param>
    ''' <returns>A formatted list of extensions.</returns>
    Private Function GetFormattedExtensions(ByVal extensions As List(Of String)) As String
        ' Each entry gets ";*" in front and the first ';' is dropped, so ".a", ".b" gives
        ' "*.a;*.b". Only '*' is added, so entries must carry their own dot.
        Dim result As String = String.Empty
        For Each extension As String In extensions
            result &= ";*" & extension
        Next
        ' Split always yields at least one element, so the lists passed here are never empty
        ' and there is always a leading ';' to remove.
        Return result.Substring(1)
    End Function

    ''' <summary>
    ''' Indicates if the specified string is a valid extension defined in the list of extensions.
    ''' </summary>
    ''' <param name="extension">The extension.</param>
    ''' <param name="extensions">The extensions.</param>
    ''' <returns>True if the extension belongs to the list of extensions, false otherwise.</returns>
    Private Function IsValidExtension(ByVal extension As String, ByVal extensions As List(Of String)) As String
        ' Both sides are lower-cased with the current culture, so ".A" matches ".a". Otherwise
        ' the text must match an entry exactly, dot included, and extension must not be
        ' Nothing.
        Dim lowerExtension = extension.ToLower

        For Each value In extensions
            If value.ToLower = lowerExtension Then
                ' The first match wins, so duplicate entries change nothing.
                Return True
            End If
        Next
        Return False
    End Function

#End Region

End Class
