' Copies, cuts and pastes groups of drawing shapes through the system clipboard as code snippets,
' and can also paste from a snippet file on the clipboard. A copy wraps the snippet in a
' serializable wrapper that carries a fresh GUID. Comparing that GUID with the last one this
' instance produced tells a repeated local paste apart from content copied elsewhere. A repeated
' local paste into the same unscrolled document lands just below the previous one; any other paste
' is centred in the visible area. The copy source document, its scroll offset and both GUIDs are
' shared state, updated by copy, paste and clipboard calls.
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary

Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.Model.CodeLibrary
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization

Namespace Utils
    Public Class ShapeCopyManager
        Private m_Snippet As CodeSnippetPlaceHolder
        ''' <summary>
        ''' The type's full name is the clipboard format under which snippets are stored and looked
        ''' up.
        ''' </summary>
        Private m_ClipboardDataType As Type = GetType(SnippetClipboardWrapper)
        Private m_ClipboardSnippetId As Guid
        ''' <summary>
        ''' GUID of the snippet this instance last wrote or re-copied after a paste; equality with
        ''' m_ClipboardSnippetId means the clipboard content is local.
        ''' </summary>
        Private m_LastSnippetIdUsed As Guid
        ''' <summary>
        ''' Together with m_ClipboardFileWrapper, caches the last snippet file read from the
        ''' clipboard.
        ''' </summary>
        Private m_ClipboardFileSnippet As IO.FileInfo
        Private m_ClipboardFileWrapper As SnippetClipboardWrapper
        Private m_DocumentCopySource As IDrawingDocument
        ''' <summary>
        ''' Scroll offset recorded at the last copy or paste; a paste at a different offset is
        ''' centred instead of cascaded.
        ''' </summary>
        Private m_LastPasteScrollOffset As Point

        Public ReadOnly Property IsSomethingCopied() As Boolean
            Get
                Return ClipboardMonitor.IsSomethingCopied
            End Get
        End Property

        ''' <summary>
        ''' Registers both the snippet data format and the snippet file extensions with
        ''' ClipboardMonitor, which IsSomethingCopied and PasteShapes rely on.
        ''' </summary>
        Public Sub New()
            ClipboardMonitor.AddObjectTypeMonitoring(m_ClipboardDataType)
            ClipboardMonitor.AddFileTypeMonitoring(OdmInfo.CodeSnippetOpenExtensions.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))
        End Sub

        Public Sub CopySelectedShapes(ByVal fromDocument As DrawingDocumentController)
            CopySelectedShapes(fromDocument, True)
        End Sub

        ''' <summary>
        ''' With saveToClipboard False, only the internal snippet and copy state are refreshed;
        ''' PasteShapes uses this after pasting foreign content.
        ''' </summary>
        Public Sub CopySelectedShapes(ByVal fromDocument As DrawingDocumentController, ByVal saveToClipboard As Boolean)
            If fromDocument.SelectedObjects.Length = 0 Then
                Return
            End If

            m_Snippet = CodeSnippetPlaceHolder.BuildFromObjects(fromDocument.SelectedShapes, fromDocument.Application.DevicePlatform)
            m_DocumentCopySource = fromDocument.Document

            Dim fromView As Views.IDrawingDocumentView = TryCast(fromDocument.View, Views.IDrawingDocumentView)

            If fromView IsNot Nothing Then
                ' Stores where the view is scrolled, so a later paste can tell whether the user
                ' scrolled since this copy.
                m_LastPasteScrollOffset = fromView.PointToClient(fromView.ScreenBounds.Location)

                If saveToClipboard Then
                    ' The selection image goes on the clipboard next to the snippet when a view
                    ' exists; otherwise only the snippet is stored.
                    Using curImage = fromView.GetImageFromSelection
                        SaveSnippetToClipboard(curImage)
                    End Using
                End If
            ElseIf saveToClipboard Then
                SaveSnippetToClipboard()
            End If
        End Sub

        Public Sub CutSelectedShapes(ByVal fromDocument As DrawingDocumentController)
            If fromDocument.SelectedObjects.Length = 0 Then
                Return
            End If

            CopySelectedShapes(fromDocument)
            fromDocument.DeleteSelectedObjects()
        End Sub

        ''' <summary>
        ''' Does nothing when the monitor reports no copied content or the clipboard holds no
        ''' readable snippet.
        ''' </summary>
        Public Sub PasteShapes(ByVal intoDocument As DrawingDocumentController)
            If Not ClipboardMonitor.IsSomethingCopied Then
                Return
            End If

            If Not ReadSnippetFromClipboard() Then
                Return
            End If

            Dim curView = DirectCast(intoDocument.View, Views.IDrawingDocumentView)
            Dim snippetBounds = m_Snippet.Snippet.GetBounds()
            Dim scrollOffset = curView.PointToClient(curView.ScreenBounds.Location)
            ' A clone is added to the drawing so m_Snippet stays untouched for later pastes.
            Dim clonedSnippet = CodeLibraryStreamManager.Instance.CloneBySerialization(m_Snippet)
            Dim location As New Point

            ' Cascade case: same document, same scroll position and clipboard content produced by
            ' this instance. The copy goes just under the previous bounds, 24 units lower still
            ' when it holds more than one object.
            If m_DocumentCopySource Is intoDocument.Document AndAlso m_LastPasteScrollOffset = scrollOffset AndAlso m_LastSnippetIdUsed = m_ClipboardSnippetId Then
                location = New Point(snippetBounds.X, snippetBounds.Bottom)

                If clonedSnippet.Snippet.Count > 1 Then
                    location.Y += 24
                End If
            Else
                ' Converts the visible screen size into drawing units. For example, 800 pixels
                ' wide at zoom 200 gives 400, and a snippet 100 wide is offset by (400 - 100) / 2
                ' = 150 before the scroll offset is added.
                Dim pageWidth As Integer = curView.ScreenBounds.Width / (intoDocument.Zoom / 100)
                Dim pageHeight As Integer = curView.ScreenBounds.Height / (intoDocument.Zoom / 100)

                location.Offset(New Point((pageWidth - snippetBounds.Width) / 2, (pageHeight - snippetBounds.Height) / 2))
                location.Offset(scrollOffset)
            End If

            ' The snippet counts as local only when the clipboard GUID matches the one this
            ' instance last used. Only non-local snippets can trigger the configuration override
            ' prompt.
            Dim success = AddCodeSnippetInDrawing(intoDocument, clonedSnippet, location, True, m_LastSnippetIdUsed = m_ClipboardSnippetId)
            m_LastPasteScrollOffset = curView.PointToClient(curView.ScreenBounds.Location)
            ' The stored snippet is shifted, not the clone, so the bounds read on the next
            ' matching paste start from this copy's position.
            m_Snippet.ApplyLocationOffset(location)
            m_DocumentCopySource = intoDocument.Document

            ' Foreign content that pasted successfully is re-copied from the new selection without
            ' touching the clipboard. Its GUID is marked as used, so further pastes of it cascade
            ' like local copies.
            If success AndAlso m_LastSnippetIdUsed <> m_ClipboardSnippetId Then
                CopySelectedShapes(intoDocument, False)
                m_LastSnippetIdUsed = m_ClipboardSnippetId
            End If
        End Sub

        ''' <summary>
        ''' Returns False when the user cancels at the unsupported-objects prompt or when the batch
        ''' update never started. Answering No adds the snippet unconverted.
        ''' </summary>
        Public Function AddCodeSnippetInDrawing(ByVal intoDocument As DrawingDocumentController, ByVal snippetPlaceHolder As CodeSnippetPlaceHolder, ByVal location As Point, ByVal recenter As Boolean, ByVal isLocalProject As Boolean) As Boolean
            Cursor.Current = Cursors.WaitCursor
            Dim succeeded As Boolean

            Try
                Dim processUnsupportedObjects = True

                If snippetPlaceHolder.ContainsUnsupportedObjects(intoDocument.Application.DevicePlatform) Then
                    Dim result = MessageBox.Show("It appears that some objects contained in this code snippet are not supported by the current platform." & Environment.NewLine & Environment.NewLine & "Do you want to try to convert it automatically ?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                    If result = DialogResult.Cancel Then
                        processUnsupportedObjects = False
                    ElseIf result = DialogResult.Yes Then
                        Dim projectConverter As New Compatibility.ProjectConverter

                        projectConverter.LoadDefaultRules()
                        projectConverter.ConvertCodeSnippet(snippetPlaceHolder, intoDocument.Document.Project)
                    End If
                End If

                If processUnsupportedObjects Then
                    Dim overrideConfigFromConfiguredObjects = True

                    If Not isLocalProject AndAlso snippetPlaceHolder.ContainsConfiguration() Then
                        overrideConfigFromConfiguredObjects = MessageBox.Show("Do you want to override the configuration of the project resources with the configuration that is saved in the code snippet ?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                    End If

                    intoDocument.BeginBatchUpdate()
                    ' Set before the insertion so FinishBatchUpdate still pairs with
                    ' BeginBatchUpdate if the insertion throws.
                    succeeded = True
                    snippetPlaceHolder.AddCodeSnippetInDrawingDocument("Copy", intoDocument.Document, location, AutoIncrementModeHelper.AllowsAutoIncrement(intoDocument.Application.AutoIncrementMode), overrideConfigFromConfiguredObjects, isLocalProject, Nothing, AutoIncrementModeHelper.AllowsAutoIncrementToPreconfiguredResources(intoDocument.Application.AutoIncrementMode), AutoIncrementModeHelper.PrefersPreconfiguredResources(intoDocument.Application.AutoIncrementMode))
                    intoDocument.SelectedObjects = snippetPlaceHolder.Snippet.ToArray()

                    If recenter Then
                        intoDocument.EnsureGraphicalObjectsVisible(New List(Of Shapes.IGraphicalObject)(intoDocument.SelectedShapes), Not isLocalProject)
                    End If
                End If
            Finally
                If succeeded Then
                    intoDocument.FinishBatchUpdate()
                End If

                ' Reactivating the document and restoring the cursor happen whether or not the
                ' snippet was added.
                intoDocument.Activate()
                Cursor.Current = Cursors.Default
            End Try

            Return succeeded
        End Function

#Region "Clipboard"
        ''' <summary>
        ''' Prefers the serialized snippet format and falls back to the first file in a file drop
        ''' list. Returns False when neither yields a snippet.
        ''' </summary>
        Private Function ReadSnippetFromClipboard() As Boolean
            Dim snippetWrapper As SnippetClipboardWrapper = Nothing

            If Clipboard.ContainsData(m_ClipboardDataType.FullName) Then
                ' Deserialization runs inside a streaming-context scope so objects being rebuilt
                ' can receive the injected context.
                Using New DeserializationStreamingContextInjectionScope(DeserializationStreamingContextInjectionMonitor.Instance, New DeserializationStreamingContext())
                    snippetWrapper = TryCast(Clipboard.GetData(m_ClipboardDataType.FullName), SnippetClipboardWrapper)

                    If snippetWrapper Is Nothing Then
                        Throw New InvalidOperationException("Failed to read data from clipboard.")
                    End If
                End Using
            ElseIf snippetWrapper Is Nothing AndAlso Clipboard.ContainsFileDropList() Then
                snippetWrapper = GetSnippetFromFile(Clipboard.GetFileDropList()(0))
            End If

            If snippetWrapper Is Nothing Then
                Return False
            End If

            ' m_Snippet is replaced only for a new GUID, so repeated pastes of the same content
            ' keep the locally offset snippet that drives cascading.
            If m_Snippet Is Nothing Then
                m_Snippet = snippetWrapper.Snippet
                m_ClipboardSnippetId = snippetWrapper.Guid
            ElseIf snippetWrapper.Guid <> m_ClipboardSnippetId Then
                m_Snippet = snippetWrapper.Snippet
                m_ClipboardSnippetId = snippetWrapper.Guid
            End If

            Return True
        End Function

        Private Sub SaveSnippetToClipboard()
            SaveSnippetToClipboard(Nothing)
        End Sub

        Private Sub SaveSnippetToClipboard(ByVal img As Image)
            Dim snippetWrapper As New SnippetClipboardWrapper(m_Snippet)
            Dim clipboardObj As New DataObject

            ' Stored with autoconversion under the wrapper type's full name, the same key
            ' ReadSnippetFromClipboard checks.
            clipboardObj.SetData(m_ClipboardDataType.FullName, True, snippetWrapper)

            If img IsNot Nothing Then
                ' A copy: the caller disposes img, and Mono's clipboard reads the image only when asked.
                clipboardObj.SetImage(New Bitmap(img))
            End If

            Try
                ' Passing True keeps the data on the clipboard after the application exits. Both
                ' GUIDs change only when the clipboard write succeeds.
                Clipboard.SetDataObject(clipboardObj, True)
                m_ClipboardSnippetId = snippetWrapper.Guid
                m_LastSnippetIdUsed = snippetWrapper.Guid
            Catch ex As ExternalException
                ErrorManager.LogError(ex, "Clipboard already in use. ")
            End Try
        End Sub

        Private Function GetSnippetFromFile(ByVal file As String) As SnippetClipboardWrapper
            Dim clipboardFile As New IO.FileInfo(file)

            If Not clipboardFile.Exists Then
                Return Nothing
            End If

            Dim isSnippetFile As Boolean
            For Each snippetExt As String In OdmInfo.CodeSnippetOpenExtensions.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                ' The extension check uses ordinal, case-sensitive EndsWith against each trimmed
                ' configured extension.
                If clipboardFile.Extension.EndsWith(snippetExt.Trim()) Then
                    isSnippetFile = True
                    Exit For
                End If
            Next

            If Not isSnippetFile Then
                Return Nothing
            ElseIf m_ClipboardFileSnippet IsNot Nothing AndAlso clipboardFile.FullName = m_ClipboardFileSnippet.FullName AndAlso clipboardFile.LastWriteTimeUtc = m_ClipboardFileSnippet.LastWriteTimeUtc Then
                Return m_ClipboardFileWrapper
            End If

            m_ClipboardFileWrapper = New SnippetClipboardWrapper(CodeSnippetPlaceHolder.FromFile(clipboardFile.FullName))
            m_ClipboardFileSnippet = clipboardFile
            Return m_ClipboardFileWrapper
        End Function

        ''' <summary>
        ''' Serializable so it can travel through the clipboard. The GUID is created once at
        ''' construction and serialized with the snippet, so it identifies the same copy after a
        ''' round trip.
        ''' </summary>
        <Serializable()> _
        Private Class SnippetClipboardWrapper
            Private m_Guid As System.Guid = System.Guid.NewGuid()
            Private m_Snippet As CodeSnippetPlaceHolder

            Public ReadOnly Property Guid() As Guid
                Get
                    Return m_Guid
                End Get
            End Property

            Public ReadOnly Property Snippet() As CodeSnippetPlaceHolder
                Get
                    Return m_Snippet
                End Get
            End Property

            Public Sub New(ByVal snippet As CodeSnippetPlaceHolder)
                m_Snippet = snippet
            End Sub
        End Class
#End Region
    End Class
End Namespace
