' Makes a block take its value by tag name instead of by a wire. It pairs with an outgoing tag of
' the same name through the document's TagManager and offers one numeric output. Registration
' follows the block's name and its document, so a TagName change, a move between documents and
' deserialization each register it again. GetReferencedOutputPort walks to the matching outgoing
' tag and on through chains of incoming tags to the source port, and a visited list stops cycles;
' GetReferenceObject takes one hop only.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
<Serializable(), DefaultProperty("TagName"), ContextualHelp(180)> _
Public Class IncomingTag
    Inherits Block
    Implements ISingleOutput, IReferenceObject

#Region " Properties and fields "

    <Browsable(False)> _
    Public Overrides Property Name() As String
        Get
            Return MyBase.Name
        End Get
        Set(ByVal value As String)
            MyBase.Name = value
        End Set
    End Property

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Reference Target"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image
        Return Shape.GetBlockImage("ReferenceTarget")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.General
        End Get
    End Property

    ''' <summary>
    ''' Typed view of the "TagName" entry that CreateProperties adds.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property TagNameProperty As StringProperty
        Get
            Return CType(Me.Properties("TagName"), StringProperty)
        End Get
    End Property

    <DCDescription("IncomingTag_TagName_DescriptionAttribute"),
     DCCategory("General_CategoryAttribute_Design"),
     DefaultValue(""),
     TypeConverter(GetType(NameTagTypeConverter)), CompilationTrigger()>
    Public Property TagName() As String
        Get
            Return Me.TagNameProperty.Value
        End Get
        Set(ByVal value As String)
            ' The previous name is read before the write so the TagManager can move this block
            ' from the old name's entry to the new one. Without a document nothing is registered
            ' here, and OnDocumentChanged does it once the block is placed.
            Dim oldValue As String = Me.TagName
            Me.TagNameProperty.Value = value.Trim()
            If Me.Document IsNot Nothing Then
                Me.Document.TagManager.RegisterIncomingTag(Me, oldValue)
            End If
        End Set
    End Property

    Private ReadOnly Property TagReferenceDisplayText() As String Implements ISingleOutput.DisplayText
        Get
            Return Me.TagName
        End Get
    End Property

    Private ReadOnly Property Output() As IOutputPort Implements ISingleOutput.Output
        Get
            Return Me.OutputPorts(0)
        End Get
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property IsEndPoint() As Boolean
        Get
            Return MyBase.IsEndPoint
        End Get
    End Property

    <Browsable(False)> _
    Public Overrides ReadOnly Property IsRoot() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Creates a new instance of the IncomingTag class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        CreatePorts()
        MyBase.Width = 96
    End Sub

    ''' <summary>
    ''' Both constructors build the ports, so Output at index 0 exists after loading too. Only the
    ''' default constructor sets the width of 96.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        CreatePorts()
    End Sub

    Protected Overloads Overrides Sub CreateProperties()
        Me.Properties.Add(New StringProperty("TagName", String.Empty, String.Empty))
    End Sub

    Private Sub CreatePorts()
        Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
    End Sub

    Public Overrides Function Clone() As Shape
        Dim blk As New IncomingTag()
        CopyShapeProperties(blk)
        Return blk
    End Function

    ''' <summary>
    ''' Checks if the current Incoming Tag is connected to an outgoing reference tag.
    ''' </summary>
    Public Function GetOutgoingTag() As OutgoingTag
        If Me.Document IsNot Nothing Then
            Return Me.Document.TagManager.GetOutgoingTag(Me.TagName)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Finds the output port referenced by this object.
    ''' </summary>
    ''' <returns>The reference output port.</returns>
    Public Function GetReferencedOutputPort() As IOutputPort
        Return InternalGetReferencedOutputPort(New List(Of IncomingTag), False)
    End Function

    Public Function GetReferencedOutputPort(throwError As Boolean) As IOutputPort
        Return InternalGetReferencedOutputPort(New List(Of IncomingTag), throwError)
    End Function

    ''' <summary>
    ''' Example: tag A named "x" finds outgoing tag "x", whose input is wired from incoming tag B
    ''' named "y". The walk repeats for B and returns the port that feeds outgoing tag "y".
    ''' portsRead is shared across the recursion, so reaching A again throws
    ''' CircularReferenceException whatever throwError says. A missing outgoing tag throws only when
    ''' throwError is set and otherwise yields Nothing. An outgoing tag with nothing connected
    ''' yields Nothing in both cases.
    ''' </summary>
    Private Function InternalGetReferencedOutputPort(ByVal portsRead As List(Of IncomingTag), throwError As Boolean) As IOutputPort

        If portsRead.Contains(Me) Then
            Throw New Compilation.CircularReferenceException("Circular reference detected for tag name """ & Me.TagName & """.")
        End If
        portsRead.Add(Me)

        Dim ogTag As OutgoingTag = Me.GetOutgoingTag()
        If ogTag Is Nothing Then
            If throwError Then
                Throw New Compilation.MissingTagSourceException(Me)
            End If

        End If
        If ogTag Is Nothing Then
            Return Nothing
        Else

            Dim reference As IOutputPort = ogTag.GetConnectedOutputPort()
            If reference IsNot Nothing AndAlso TypeOf reference.Block Is IncomingTag Then
                reference = CType(reference.Block, IncomingTag).InternalGetReferencedOutputPort(portsRead, throwError)
            End If
            Return reference
        End If
    End Function

    ''' <summary>
    ''' When the base walk stops at this block, the furthest block becomes the one at the far end of
    ''' the first outgoing link. Level is left as the base set it.
    ''' </summary>
    Friend Overrides Function InternalGetFurthestBlock(blocksRead As System.Collections.Generic.List(Of Block), ByRef level As Integer, knownRoutes As Dictionary(Of Block, System.Tuple(Of Block, Integer))) As Block
        Dim furthestBlock As Block = MyBase.InternalGetFurthestBlock(blocksRead, level, knownRoutes)
        If furthestBlock Is Me Then
            If Me.OutgoingLinks.Count > 0 Then
                furthestBlock = Me.OutgoingLinks(0).ToPort.Block
            End If
        End If
        Return furthestBlock
    End Function

    ''' <summary>
    ''' The block ends up registered only in the document it now belongs to.
    ''' </summary>
    Protected Overrides Sub OnDocumentChanged(oldDocument As IDrawingDocument, newDocument As IDrawingDocument)
        If oldDocument IsNot Nothing Then
            oldDocument.TagManager.UnregisterIncomingTag(Me)
        End If
        If newDocument IsNot Nothing Then
            newDocument.TagManager.RegisterIncomingTag(Me, Me.TagName)
        End If
        MyBase.OnDocumentChanged(oldDocument, newDocument)
    End Sub

    Protected Overrides Sub OnAfterDeserialization(info As System.Runtime.Serialization.SerializationInfo)
        MyBase.OnAfterDeserialization(info)
        ' Goes through the setter, which registers the block when a document is present; the next
        ' call then registers it under the trimmed name again.
        Me.TagName = Me.TagName.Trim()

        If Me.Document IsNot Nothing Then
            Me.Document.TagManager.RegisterIncomingTag(Me, Me.TagName)
        End If
    End Sub

    ''' <summary>
    ''' Takes one step only. It returns the block owning the port wired into the matching outgoing
    ''' tag, which may be another incoming tag. It returns Nothing when there is no tag or no
    ''' connection.
    ''' </summary>
    Public Function GetReferenceObject() As Object Implements IReferenceObject.GetReferenceObject
        Dim ogTag As OutgoingTag = Me.GetOutgoingTag()
        Dim port As IOutputPort = If(ogTag Is Nothing, Nothing, ogTag.GetConnectedOutputPort())
        If port Is Nothing Then
            Return Nothing
        Else
            Return port.Block
        End If
    End Function

#End Region

End Class
End Namespace
