' Runs one Find and Replace for a single search text and option set; the constructor turns them
' into one Regex that is used both for searching and for replacing. PerformSearch gathers the
' objects of the chosen scope, tests each one and records every matching name or property as a
' SearchResultItem, raising started, progress and finished events around the work. FindNext and
' ReplaceNext then share a cursor over that list, FindAll hands the whole list to the search
' results pane, and ReplaceAll rewrites every recorded match. Only PerformSearch resets the list
' and the cursor, so it must run before the other methods have anything to act on.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Shared.Properties

Namespace Utils

    ''' <summary>
    ''' One Find and Replace search: PerformSearch collects, in the scope the parameters name, the
    ''' objects whose name, type, port names, text properties or resource properties match the
    ''' searched text (plain, whole word or regular expression); FindNext shows them one by one,
    ''' FindAll lists them in the search results pane and the Replace methods rewrite the matched
    ''' text.
    ''' </summary>
    Public Class SearchManager

#Region "Fields"
        Private ReadOnly m_Application As GplApplication
        Private ReadOnly m_Parameters As SearchParameters
        Private ReadOnly m_Text As String
        Private ReadOnly m_Pattern As Regex
        ''' <summary>
        ''' Checked before each searched object and each replaced item, so a cancellation stops
        ''' between objects, never in the middle of one.
        ''' </summary>
        Private ReadOnly m_CancellationToken As CancellationToken
        Private ReadOnly m_SearchResult As New List(Of SearchResultItem)
        ''' <summary>
        ''' -1 means no match has been shown yet, so the first FindNext shows index 0.
        ''' </summary>
        Private m_CurrentIndex As Integer = -1
        Private m_Running As Boolean
        Private m_ReplaceFailed As Boolean
        Private m_SearchDuration As TimeSpan
#End Region 'Fields

#Region "Events"
        Public Event SearchStarted(ByVal sender As Object, ByVal e As EventArgs)
        Public Event SearchProgress(ByVal sender As Object, ByVal e As SearchProgressEventArgs)
        Public Event SearchFinished(ByVal sender As Object, ByVal e As EventArgs)
#End Region 'Events

#Region "Constructor"
        Public Sub New(ByVal application As GplApplication, ByVal text As String, ByVal parameters As SearchParameters, ByVal cancellationToken As CancellationToken)
            m_Application = application
            m_Text = text
            m_Parameters = parameters
            m_CancellationToken = cancellationToken
            ' Plain text is escaped so its characters match literally: "a.b" becomes "a\.b" and no
            ' longer matches "axb".
            Dim pattern As String = If(parameters.UseRegularExpressions, text, Regex.Escape(text))
            ' With whole word on, the word boundaries make "Pump" match "Pump 1" but not "Pumps".
            If parameters.MatchWholeWord Then pattern = "\b" & pattern & "\b"
            m_Pattern = New Regex(pattern, If(parameters.MatchCase, RegexOptions.None, RegexOptions.IgnoreCase))
        End Sub
#End Region 'Constructor

#Region "Properties"
        Public ReadOnly Property SearchResult() As List(Of SearchResultItem)
            Get
                ' Returns the live list, not a copy; PerformSearch clears and refills this same
                ' instance.
                Return m_SearchResult
            End Get
        End Property

        Public ReadOnly Property Running() As Boolean
            Get
                Return m_Running
            End Get
        End Property

        Public ReadOnly Property SearchDuration() As TimeSpan
            Get
                Return m_SearchDuration
            End Get
        End Property

        ''' <summary>
        ''' True when a replacement could not be written back (read-only or rejected value).
        ''' </summary>
        Public ReadOnly Property ReplaceFailed() As Boolean
            Get
                Return m_ReplaceFailed
            End Get
        End Property
#End Region 'Properties

#Region "Search"
        ''' <summary>
        ''' Fills SearchResult. A progress handler setting Cancel, or the cancellation token, stops
        ''' the search with the matches found so far.
        ''' </summary>
        Public Sub PerformSearch()
            Dim watch As Stopwatch = Stopwatch.StartNew()
            m_Running = True
            m_SearchResult.Clear()
            m_CurrentIndex = -1
            RaiseEvent SearchStarted(Me, EventArgs.Empty)
            ' The Finally block clears Running, records the duration and raises SearchFinished
            ' even when the search throws or is stopped, so listeners always see the end of a
            ' search.
            Try
                Dim objects As List(Of Object) = GetSearchedObjects()
                For index As Integer = 0 To objects.Count - 1
                    If m_CancellationToken.IsCancellationRequested Then Exit For
                    ' The progress arguments carry the total count, the current index and the
                    ' object; for example, index 4 of 10 means the fifth object is about to be
                    ' searched. A handler may set Cancel.
                    Dim progress As New SearchProgressEventArgs(objects.Count, index, objects(index))
                    RaiseEvent SearchProgress(Me, progress)
                    If progress.Cancel Then Exit For
                    SearchObject(objects(index))
                Next
            Finally
                m_Running = False
                m_SearchDuration = watch.Elapsed
                RaiseEvent SearchFinished(Me, EventArgs.Empty)
            End Try
        End Sub

        Private Function GetSearchedObjects() As List(Of Object)
            Dim objects As New List(Of Object)
            Dim manager As ProjectManager = m_Application.ProjectManager
            ' Without an open project the search finds nothing. In the selection scope, the active
            ' document's selected objects are taken as they are, not only shapes.
            If manager Is Nothing OrElse manager.Project Is Nothing Then Return objects
            Select Case m_Parameters.Location
                Case SearchLocation.Selection
                    Dim selectable As ISelectableObjects = TryCast(manager.ActiveDocument, ISelectableObjects)
                    If selectable IsNot Nothing AndAlso selectable.SelectedObjects IsNot Nothing Then objects.AddRange(selectable.SelectedObjects)
                Case SearchLocation.CurrentDocument
                    If manager.ActiveDocument IsNot Nothing Then AddDocumentShapes(manager.ActiveDocument.Document, objects)
                Case SearchLocation.AllOpenedDocuments
                    For Each controller As DocumentController In manager.Documents
                        AddDocumentShapes(controller.Document, objects)
                    Next
                Case SearchLocation.EntireProject
                    objects.AddRange(manager.Project.GetShapesOfType(GetType(Shape), True))
            End Select
            ' Resources are added after the shapes whatever the scope, so resource matches follow
            ' shape matches in the results.
            If m_Parameters.SearchInResourceProperties Then
                objects.AddRange(manager.Project.ResourceManager.GetResources(GetType(AdvancedConfigurableResource), True))
            End If
            Return objects
        End Function

        Private Shared Sub AddDocumentShapes(ByVal document As IDocument, ByVal objects As List(Of Object))
            Dim drawing As IDrawingDocument = TryCast(document, IDrawingDocument)
            ' Documents that are not drawings contribute no objects.
            If drawing IsNot Nothing Then objects.AddRange(drawing.GetShapesOfType(GetType(Shape), True))
        End Sub

        Private Sub SearchObject(ByVal obj As Object)
            ' A resource is matched only on the values of its Properties, each converted with
            ' CStr, and adds one item per matching property. It is not tested for name, type or
            ' ports.
            If TypeOf obj Is AdvancedConfigurableResource Then
                For Each prop As ObjectProperty In DirectCast(obj, AdvancedConfigurableResource).Properties
                    If prop.Value IsNot Nothing AndAlso m_Pattern.IsMatch(CStr(prop.Value)) Then m_SearchResult.Add(New SearchResultItem(obj, prop, prop.Value))
                Next
                Return
            End If
            ' The Name property is found through TypeDescriptor; AddIfMatch skips objects that
            ' have no such property.
            If TypeOf obj Is IGraphicalObject Then AddIfMatch(obj, TypeDescriptor.GetProperties(obj)("Name"))
            If m_Parameters.SearchInObjectType AndAlso TypeOf obj Is Shape AndAlso m_Pattern.IsMatch(DirectCast(obj, Shape).ProgrammaticName) Then
                ' A type match is recorded without a property, so it marks where the match is but
                ' carries no value to rewrite.
                m_SearchResult.Add(New SearchResultItem(obj))
            End If
            If m_Parameters.SearchInPorts AndAlso TypeOf obj Is Block Then
                For Each port As IPort In DirectCast(obj, Block).InputPorts.Cast(Of IPort).Concat(DirectCast(obj, Block).OutputPorts.Cast(Of IPort))
                    AddIfMatch(port, TypeDescriptor.GetProperties(port)("Name"))
                Next
            End If
            If m_Parameters.SearchInProperties Then
                For Each descriptor As PropertyDescriptor In TypeDescriptor.GetProperties(obj, New Attribute() {BrowsableAttribute.Yes})
                    ' Name is left out here because it is the one property tested separately
                    ' above. Each other matching string property adds its own item, so one object
                    ' can appear several times in the results.
                    If descriptor.Name <> "Name" AndAlso descriptor.PropertyType Is GetType(String) Then AddIfMatch(obj, descriptor)
                Next
            End If
        End Sub

        Private Sub AddIfMatch(ByVal obj As Object, ByVal descriptor As PropertyDescriptor)
            If descriptor Is Nothing Then Return
            ' Values that are Nothing or are not strings are skipped.
            Dim value As String = TryCast(descriptor.GetValue(obj), String)
            If value IsNot Nothing AndAlso m_Pattern.IsMatch(value) Then m_SearchResult.Add(New SearchResultItem(obj, descriptor, value))
        End Sub
#End Region 'Search

#Region "Find and replace"
        ''' <summary>
        ''' Shows the next match, starting again at the first after the last.
        ''' </summary>
        Public Sub FindNext()
            If m_SearchResult.Count = 0 Then Return
            ' The index wraps around: with 3 matches it goes 0, 1, 2 and then back to 0.
            m_CurrentIndex = (m_CurrentIndex + 1) Mod m_SearchResult.Count
            m_Application.SearchResultsPane.DisplayObject(m_SearchResult(m_CurrentIndex).Item, False)
        End Sub

        Public Sub FindAll()
            m_Application.SearchResultsPane.DisplaySearchResults(String.Format("Find all ""{0}""", m_Text), m_SearchResult)
        End Sub

        ''' <summary>
        ''' Replaces the matched text of the shown match, then shows the next one.
        ''' </summary>
        Public Sub ReplaceNext(ByVal replacement As String)
            If m_SearchResult.Count = 0 Then Return
            ' When no match has been shown yet, the first match is the one replaced.
            If m_CurrentIndex < 0 Then m_CurrentIndex = 0
            Replace(m_SearchResult(m_CurrentIndex), replacement)
            ShowReplacedValues()
            ' Replaced items stay in the list, so after a full round FindNext comes back to them.
            FindNext()
        End Sub

        Public Sub ReplaceAll(ByVal replacement As String)
            For Each item In m_SearchResult
                If m_CancellationToken.IsCancellationRequested Then Exit For
                Replace(item, replacement)
            Next
            ' The Properties pane is refreshed once after all items rather than after each one.
            ShowReplacedValues()
        End Sub

        ''' <summary>
        ''' The Properties pane shows the values it read when its objects were selected (it
        ''' re-reads them only after an undo or a change marked RefreshProperties.All), so the
        ''' selection is shown again to read the replaced values.
        ''' </summary>
        Private Sub ShowReplacedValues()
            If m_Application.PropertyEditor IsNot Nothing Then m_Application.PropertyEditor.SelectedObjects = m_Application.PropertyEditor.SelectedObjects
        End Sub

        Private Sub Replace(ByVal item As SearchResultItem, ByVal replacement As String)
            Try
                For Each pair In item.PropertiesValues
                    ' The value stored at search time is rewritten, not the property's current
                    ' value. Because it goes through Regex.Replace, "$0" or "$1" in the
                    ' replacement refer to the match, so "Pump" with the replacement "Old$0"
                    ' becomes "OldPump".
                    Dim newValue As String = m_Pattern.Replace(CStr(pair.Value), replacement)
                    If TypeOf pair.Key Is PropertyDescriptor Then
                        DirectCast(pair.Key, PropertyDescriptor).SetValue(item.Item, newValue)
                    ElseIf TypeOf pair.Key Is ObjectProperty Then
                        DirectCast(pair.Key, ObjectProperty).Value = newValue
                    End If
                Next
            Catch ex As Exception
                ' An exception skips this item's remaining properties, but ReplaceAll goes on with
                ' the next item. ReplaceFailed is set only here, so it stays True for the rest of
                ' this manager's life.
                m_ReplaceFailed = True
                MessageBox.Show(ex.Message, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub
#End Region 'Find and replace

    End Class

End Namespace
