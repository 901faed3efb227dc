' A block with one numeric input that publishes its value under a tag name, which IncomingTag
' blocks find through the document's TagManager. Setting TagName rejects a non-empty name already
' held by another outgoing tag, trims and stores it, then re-registers the block along with its
' previous name. The OnPropertyChanged override then moves every incoming tag that used the old
' name over to the new one. IsEndPoint, the furthest-block search and GetReferenceObject follow
' the tag either forward to its incoming tags or back through the input link to the source block.
' After deserialization the name goes through the setter again and is registered with the manager.
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Documents
Imports Braretix.Gpl.Model.Documents.Inspector
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Links
Imports Braretix.Gpl.Model.Tags
Imports Braretix.Shared.Runtime
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks

    <Serializable>
    <DefaultProperty("TagName")>
    <ContextualHelp(179)>
    Public Class OutgoingTag
        Inherits Block
        Implements ISingleInput, IReferenceObject

        <Browsable(False)>
        Public Overrides Property Name As String
            Get
                Return MyBase.Name
            End Get

            Set(ByVal value As String)
                MyBase.Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Reference Hub"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("ReferenceHub")
        End Function

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.General
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TagNameProperty As StringProperty
            Get
                Return CType(Properties("TagName"), StringProperty)
            End Get
        End Property

        <DCDescription("OutgoingTag_TagName_DescriptionAttribute")>
        <DCCategory("General_CategoryAttribute_Design")>
        <DefaultValue("")>
        <CompilationTrigger>
        Public Property TagName As String
            Get
                Return CStr(TagNameProperty.Value)
            End Get

            Set(ByVal value As String)
                ' Only non-empty names are checked, and only inside a document; empty names may be
                ' shared by any number of blocks.
                If Not String.IsNullOrEmpty(value) AndAlso Document IsNot Nothing Then
                    Dim tag As OutgoingTag = Document.TagManager.GetOutgoingTag(value)

                    ' A match on this same block is allowed, so assigning the current name again
                    ' does not throw.
                    If tag IsNot Nothing AndAlso tag IsNot Me Then
                        Throw New ArgumentException(String.Format(My.Resources.Model_Strings.OutgoingTag_TagName_AlreadyDefined, value))
                    End If
                End If

                ' Captured before the overwrite so RegisterOutgoingTag receives both this block
                ' and the name it was registered under.
                Dim oldTagName As String = Me.TagName

                TagNameProperty.Value = value.Trim()

                If Document IsNot Nothing Then
                    Document.TagManager.RegisterOutgoingTag(Me, oldTagName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The ISingleInput display text is simply the tag name.
        ''' </summary>
        Private ReadOnly Property IICompilableBlock_DisplayText As String Implements ISingleInput.DisplayText
            Get
                Return TagName
            End Get
        End Property

        Private ReadOnly Property InputPort As IInputPort Implements ISingleInput.Input
            Get
                Return CType(InputPorts(0), IInputPort)
            End Get
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property IsEndPoint As Boolean
            Get
                ' A tag counts as an end point only when it has a name and no incoming tag reads
                ' it. For example, name "A" with two readers gives False, and an empty name always
                ' gives False.
                If Not String.IsNullOrEmpty(TagName) _
                    AndAlso GetIncomingTags().Count = 0 Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public Sub New()
            CreatePorts()
            Width = 96
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Protected Overrides Sub CreateProperties()
            Properties.Add(New StringProperty("TagName", String.Empty, String.Empty))
        End Sub

        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim copy As OutgoingTag = New OutgoingTag()
            Me.CopyShapeProperties(copy)
            Return copy
        End Function

        Public Function GetIncomingTags() As List(Of IncomingTag)
            Return GetIncomingTags(TagName)
        End Function

        ''' <summary>
        ''' Outside a document this returns a new empty list, so callers can count or loop without a
        ''' null check.
        ''' </summary>
        Private Function GetIncomingTags(ByVal name As String) As List(Of IncomingTag)
            If Document IsNot Nothing Then
                Return Document.TagManager.GetIncomingTags(name)
            End If

            Return New List(Of IncomingTag)()
        End Function

        Public Function GetConnectedOutputPort() As IOutputPort
            ' The incoming link on input 0 leads to the FromPort, or to Nothing when the input is
            ' unconnected.
            Dim link As Link = CType(InputPorts(0), IInputPort).GetIncomingLink()
            If link Is Nothing Then Return Nothing
            Return link.FromPort
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, _
            ByVal oldValue As Object, _
            ByVal newValue As Object)
            ' A reference comparison picks out TagName changes from changes to any other shape
            ' property.
            If Object.ReferenceEquals(prop, TagNameProperty) Then
                ' Readers are renamed only when both the old and new names are non-empty. Giving a
                ' name for the first time or clearing it leaves incoming tags alone. For example,
                ' "A" to "B" sets every IncomingTag named "A" to "B".
                If Not String.IsNullOrEmpty(CType(newValue, String)) AndAlso Not String.IsNullOrEmpty(CType(oldValue, String)) Then
                    Dim affectedReferenceTags As List(Of IncomingTag) = GetIncomingTags(CType(oldValue, String))

                    For Each tag As IncomingTag In affectedReferenceTags
                        tag.TagName = CType(newValue, String)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Extends the depth search across the tag link: each incoming tag that reads this name is
        ''' searched as a continuation of the route.
        ''' </summary>
        Friend Overrides Function InternalGetFurthestBlock(ByVal blocksRead As List(Of Block), _
            ByRef level As Integer, _
            ByVal knownRoutes As Dictionary(Of Block, Tuple(Of Block, Integer))) As Block
            Dim previousLevel As Integer = level
            Dim maxLevel As Integer = level
            Dim furthestBlock As Block = Me
            Dim tempBlock As Block

            For Each referenceTag In GetIncomingTags()

                ' blocksRead prevents revisiting a block, which stops loops through tags that feed
                ' back on themselves.
                If Not blocksRead.Contains(referenceTag) Then
                    blocksRead.Add(referenceTag)

                    ' Each branch starts one level past the entry level, so sibling branches do
                    ' not add up. For example, entering at level 3 with branches that return 5 and
                    ' 7 gives level 7 and the block from the second branch. With no unvisited
                    ' readers, the result is Me and the level is unchanged.
                    level = previousLevel + 1
                    tempBlock = referenceTag.InternalGetFurthestBlock(blocksRead, level, knownRoutes)

                    If level > maxLevel Then
                        furthestBlock = tempBlock
                        maxLevel = level
                    End If
                End If
            Next

            level = maxLevel

            Return furthestBlock
        End Function

        Protected Overrides Sub OnAfterDeserialization(ByVal info As SerializationInfo)
            MyBase.OnAfterDeserialization(info)

            Try
                ' Going through the setter runs the duplicate check; on a clash the error is
                ' logged and the name cleared.
                TagName = TagName.Trim()
            Catch ex As ArgumentException
                ErrorManager.LogError(ex)
                TagName = String.Empty
            End Try

            If Document IsNot Nothing Then
                ' The current name is passed as the old name, since there is no earlier
                ' registration to replace.
                Document.TagManager.RegisterOutgoingTag(Me, TagName)
            End If
        End Sub

        ''' <summary>
        ''' Resolves to the block that drives the input, or Nothing when the input is unconnected.
        ''' </summary>
        Public Function GetReferenceObject() As Object Implements IReferenceObject.GetReferenceObject
            Dim connectedOutputPort As IOutputPort = GetConnectedOutputPort()

            If connectedOutputPort Is Nothing Then
                Return Nothing
            End If

            Return connectedOutputPort.Block
        End Function

    End Class

End Namespace
