Imports Braretix.Gpl.Model.Shapes.Links
Imports Braretix.Shared.Serialization
Imports System.Runtime.Serialization

Namespace Shapes.Blocks
    ''' <summary>
    ''' Composite conditional block that can also collapse to a single port. Collapse behavior is
    ''' handed to a helper that is not serialized, so both constructors create it.
    ''' </summary>
    <Serializable()> _
    <ContextualHelp(100)> _
    Public Class SimpleConditionalBlock
        Inherits ConditionalBlock
        Implements ICollapsibleBlock

#Region " Fields "

        ''' <summary>
        ''' The object overriding collapse behavior of this block.
        ''' </summary>
        <NonSerialized> _
        Private m_CollapseHelper As CollapsibleBlockHelper
#End Region

#Region " Shape-specific properties "

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' A null user name and an empty one both fall back to the fixed default, so
                ' clearing the property restores "Conditional Custom Block".
                If String.IsNullOrEmpty(Me.UserProgrammaticName) Then
                    Return "Conditional Custom Block"
                Else
                    Return Me.UserProgrammaticName
                End If
            End Get
        End Property

        ''' <summary>
        ''' Obtain the overriden name of the instance or the default programmatic name.
        ''' </summary>
        <System.ComponentModel.DisplayName("ProgrammaticName")> _
        <System.ComponentModel.Category("Design")> _
        <System.ComponentModel.Description("The overridable programmatic name of the object.")> _
        <System.ComponentModel.DefaultValue("")> _
        Public Property UserProgrammaticName() As String
            Get
                ' If the property set has no such entry, the name reads as empty instead of
                ' failing the lookup. The setter does no such check and relies on CreateProperties
                ' having added the entry.
                If Not Me.Properties.Contains("UserProgrammaticName") Then Return String.Empty
                Return CType(Me.Properties("UserProgrammaticName").Value, String)
            End Get
            Set(ByVal value As String)
                Me.Properties("UserProgrammaticName").Value = value
            End Set
        End Property 'UserProgrammaticName

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("ConditionalCustomBlock")
        End Function 'InternalGetImage

        ''' <summary>
        ''' When nested in another composite, the block takes the outer block's answer, so the
        ''' outermost composite decides. A top-level block always exposes its view.
        ''' </summary>
        Public Overrides ReadOnly Property CanExposeInternalView() As Boolean
            Get
                ' Just delegate the implementation to the parent document in case of nested composite blocks.
                Dim parentComposite As CompositeBlock = TryCast(Me.Document, CompositeBlock)
                If parentComposite IsNot Nothing Then Return parentComposite.CanExposeInternalView

                Return True
            End Get
        End Property 'CanExposeInternalView

        <System.ComponentModel.Browsable(False)> _
        Public Overrides ReadOnly Property UserCustomizable() As Boolean
            <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            Get
                ' Just delegate the implementation to the parent document in case of nested composite blocks.
                Dim parentComposite As CompositeBlock = TryCast(Me.Document, CompositeBlock)
                ' Same delegation as CanExposeInternalView. LinkCollection.GetObjectsToSerialize
                ' uses UserCustomizable to decide whether links on exported ports are saved.
                If parentComposite IsNot Nothing Then Return parentComposite.UserCustomizable

                Return True
            End Get
        End Property 'UserCustomizable


        Protected Overrides ReadOnly Property DeserializeAtConstruction() As Boolean
            <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            Get
                Return False
            End Get
        End Property 'DeserializeAtConstruction
#End Region

#Region " ICollapsibleBlock implementation "

        <DCDescription("Specifies whether the block should be displayed in a minimal view where only one port is visible.")> _
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.DefaultValue(False)> _
        <DCCategory("General_CategoryAttribute_Layout")> _
        Public Property Collapsed() As Boolean Implements ICollapsibleBlock.Collapsed
            Get
                Return m_CollapseHelper.Collapsed
            End Get
            Set(ByVal value As Boolean)
                m_CollapseHelper.Collapsed = value
            End Set
        End Property

        ''' <summary>
        ''' Return the BooleanProperty related to collapse/expand behaviour.
        ''' </summary>
        ''' <remarks>Used to know the value of the property immediately before it was changed 
        ''' and to ask for a change event to be triggered.</remarks>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property CollapsedProperty() As BooleanProperty Implements ICollapsibleBlock.CollapsedProperty
            Get
                Return m_CollapseHelper.CollapsedProperty
            End Get
        End Property
#End Region

#Region " Constructor / Destructor "

        ''' <summary>
        ''' Width is set only here. The deserialization constructor does not set it.
        ''' </summary>
        Public Sub New()
            ' Create a new instance of the helper that implements collapse functionality for this block.
            m_CollapseHelper = New CollapsibleBlockHelper(Me)
            Me.Width = 156
        End Sub 'New

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' Create a new instance of the helper that implements collapse functionality for this block.
            m_CollapseHelper = New CollapsibleBlockHelper(Me)

            ' Reads "Shps", which GetObjectData writes. This read is outside the Try below, so a
            ' stream without the entry fails here.
            Me.SetShapeCollection(DirectCast(info.GetValue("Shps", GetType(ShapeCollection)), ShapeCollection))

            Dim pageSetupInfo As DrawingDocumentPageSetupInfo = Nothing
            ' A "PageSetup" entry is used when present. Otherwise only the "PS" page size is read,
            ' by TryGetPageSizeLegacySerializationInfo.
            SerializationTools.TryGetElementInSerializationInfo(info, "PageSetup", pageSetupInfo, Nothing)
            If pageSetupInfo IsNot Nothing Then
                Me.SetPageSetup(pageSetupInfo)
            Else
                ' Legacy serialization.
                Me.TryGetPageSizeLegacySerializationInfo(info)
            End If

            Try
                ' "DP" holds only exported ports (see GetObjectData). GetValue throws
                ' SerializationException when the entry is missing; that is caught, so such
                ' streams load with only the base ports.
                Dim deserializeArrayList As ArrayList = DirectCast(info.GetValue("DP", GetType(ArrayList)), ArrayList)
                For Each pt As Port In deserializeArrayList
                    ' Entries of any other type are ignored.
                    If TypeOf pt Is ExportedInputPort Then
                        ' Each exported input goes just before the current last input port, so the
                        ' port that was last stays last and the exported inputs keep their saved
                        ' order ahead of it. At least one input port must already exist.
                        Me.InputPorts.Insert(Me.InputPorts.Count - 1, pt)
                    ElseIf TypeOf pt Is ExportedOutputPort Then
                        Me.OutputPorts.Add(pt)
                    End If
                Next
            Catch ex As SerializationException
                ' Nothing.
            End Try
        End Sub 'New

        Private Sub TryGetPageSizeLegacySerializationInfo(ByVal info As SerializationInfo)
            Dim pageSize As Size? = Nothing
            SerializationTools.TryGetElementInSerializationInfo(info, "PS", pageSize, Nothing)
            ' With no "PS" entry, the page setup stays as constructed.
            If pageSize.HasValue Then
                Me.PageSetup.SetSerializedPageSizeValue(pageSize.Value)
            End If
        End Sub

#End Region

#Region " Public methods "

        Protected Overrides Sub CreateProperties()
            MyBase.CreateProperties()
            Me.Properties.Add(New StringProperty("UserProgrammaticName", String.Empty, String.Empty))
            Me.Properties.Add(New BooleanProperty("Collapsed", False))
        End Sub

        ''' <summary>
        ''' Writes "Shps", "PageSetup" and "DP", the keys the deserialization constructor reads.
        ''' Renaming one breaks loading of streams that use the old key.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("Shps", Me.Shapes)
            info.AddValue("PageSetup", Me.PageSetup)

            ' Add only ExportedPorts to the temporary ArrayList.
            Dim DeserializeList As New ArrayList
            ' Only exported ports go into "DP". Inputs are written before outputs, but the reader
            ' dispatches on type, so order matters only within each kind.
            For Each inp As IInputPort In Me.InputPorts
                If TypeOf inp Is ExportedInputPort Then
                    DeserializeList.Add(inp)
                End If
            Next inp
            For Each outp As IOutputPort In Me.OutputPorts
                If TypeOf outp Is ExportedOutputPort Then
                    DeserializeList.Add(outp)
                End If
            Next outp
            info.AddValue("DP", DeserializeList, GetType(ArrayList))
        End Sub 'GetObjectData

        ''' <summary>
        ''' The clone comes from the public constructor, so it gets a new collapse helper and the
        ''' default width before content and properties are copied.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            ' Create a new composite block.
            Dim ClonedComposite As New SimpleConditionalBlock
            CopyCompositeBlockContent(ClonedComposite)

            ' Copy the original object's properties to the new one.
            CopyShapeProperties(ClonedComposite)

            Return ClonedComposite
        End Function 'Clone

        Protected Overrides Sub OnDevicePlatformChanged(ByVal e As System.EventArgs)
            ' Calls the base AssignResources, not this class's override, so inner blocks are not
            ' reassigned here. Instead each inner shape gets the platform notification between the
            ' before and after hooks.
            OnBeforeDevicePlatformChange(Nothing)
            MyBase.AssignResources()

            ' Iterate through all the shapes that are part of this block.
            For Each shp As Shape In Me.Shapes
                shp.NotifyDevicePlatformChanged(e)
            Next shp

            OnAfterDevicePlatformChange(Nothing)
        End Sub

        Friend Overrides Sub AssignResources()
            MyBase.AssignResources()

            ' Make sure the block is updated to reflect the new document.
            For Each shp As Shape In Me.Shapes
                Dim blk As Block = TryCast(shp, Block)
                If blk IsNot Nothing Then
                    blk.AssignResources()
                End If
            Next shp
        End Sub

        Friend Overrides Sub DeassignResources()
            MyBase.DeassignResources()

            ' Make sure the block is updated to reflect the new document.
            For Each shp As Shape In Me.Shapes
                Dim blk As Block = TryCast(shp, Block)
                If blk IsNot Nothing Then
                    blk.DeassignResources()
                End If
            Next shp
        End Sub
#End Region

#Region " ICollapsibleBlock "

        Public Overridable Function CanCollapse() As Boolean Implements ICollapsibleBlock.CanCollapse
            Return m_CollapseHelper.CanCollapse()
        End Function 'CanCollapse

        Public Overridable Function GetCollapsedPort() As IPort Implements ICollapsibleBlock.GetCollapsedPort
            Return m_CollapseHelper.GetCollapsedPort()
        End Function 'GetCollapsedPort

        Public Overridable Function GetCollapsedPortText() As String Implements ICollapsibleBlock.GetCollapsedPortText
            Return m_CollapseHelper.GetCollapsedPortText()
        End Function 'GetCollapsedPortText
#End Region

#Region " Internal methods "

        ''' <summary>
        ''' Set the Document property.
        ''' </summary>
        ''' <remarks>Overriden to update shapes when their document change.</remarks>
        Friend Overrides Sub SetDocument(ByVal document As IDrawingDocument)
            MyBase.SetDocument(document)

            ' With no project, inner shapes keep their current measurement system.
            If Me.Project IsNot Nothing Then
                ' Make sure inner IMeasurementConvertible shapes are updated if the block has been moved
                ' from one area of the project to another.
                For Each child As IMeasurementConvertible In Me.Shapes.OfType(Of IMeasurementConvertible)()
                    ' Only children implementing IMeasurementConvertible are updated.
                    child.MeasurementSystem = Me.Project.MeasurementSystem
                Next child
            End If
        End Sub 'SetDocument
#End Region

    End Class 'SimpleConditionalBlock
End Namespace
