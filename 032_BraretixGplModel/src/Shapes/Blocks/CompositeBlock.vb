' Defines ForLoop, a composite block that holds its own shape collection and page setup. It takes
' StartIndex and StopIndex numeric inputs and carries exported input and output ports for its
' contents. Also defines ForLoopIndex, a block with a visible Output port and four hidden numeric
' outputs. ForLoop serialization writes the shapes under "Shps", the page setup under "PageSetup"
' and the exported ports under "DP". The deserialization constructor reads them back in that
' order, falling back to a legacy "PS" page size. Resource assignment, platform-change notices and
' the project's measurement system are passed down to the contained shapes.
Imports System.Runtime.Serialization
Imports System.Windows.Forms

Imports Braretix.Gpl.Model.JobsPool

Imports Braretix.Gpl.Info.DeviceCorrection


Imports Braretix.Shared.Drawing
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Serialization
Imports System.ComponentModel
Imports Braretix.Shared.Json
Imports Newtonsoft.Json


Namespace Shapes.Blocks

    <Serializable()> <ContextualHelp(581)> _
    Public Class ForLoop
        Inherits CompositeBlock
        Implements IPermanentOutputs

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "For Loop"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("ForLoop")
        End Function


        ''' <summary>
        ''' Whether the block can be exposed to a fiche.
        ''' </summary>
        Public Overrides ReadOnly Property CanExposeInternalView() As Boolean
            Get
                ' A loop nested in another composite block takes the enclosing block's answer; a
                ' loop whose document is not a CompositeBlock returns True.
                If TypeOf (Me.Document) Is CompositeBlock Then
                    'CanExposeInternalView cannot be set by user because it has no UI
                    Return DirectCast(Me.Document, CompositeBlock).CanExposeInternalView
                End If
                Return True
            End Get
        End Property

        <Browsable(False)> _
        Public Overrides ReadOnly Property UserCustomizable() As Boolean
            Get
                ' The same nesting rule as CanExposeInternalView: the enclosing composite decides,
                ' and otherwise the loop is customizable.
                If TypeOf (Me.Document) Is CompositeBlock Then
                    Return DirectCast(Me.Document, CompositeBlock).UserCustomizable
                End If
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property RequiresAtLeastOneConnection() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property DeserializeAtConstruction() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Whether the debugging is enabled for the values inside the ForLoop. Usually, the debugging in a ForLoop is not helpful since it's too fast to see the intermediate values.
        ''' </summary>
        <Category("Design"), DefaultValue(False), Description("Whether the debugging is enabled for the values inside the ForLoop. Usually, the debugging in a ForLoop is not helpful since it's too fast to see the intermediate values.")> _
        Public Property DebugEnabled() As Boolean
            Get
                ' The value lives in the Properties collection rather than a field, so it travels
                ' with whatever mechanism handles Properties.
                Return CType(DebugEnabledProperty.Value, Boolean)
            End Get
            Set(ByVal value As Boolean)
                DebugEnabledProperty.Value = value
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property DebugEnabledProperty() As BooleanProperty
            Get
                ' This name must match the one registered in CreateProperties, or the lookup finds
                ' no property.
                Return Me.Properties("DebugEnabled")
            End Get
        End Property


        'version = 2 --> Debugging is disabled for ForLoop values
        Public Overrides ReadOnly Property Version() As String
            Get
                ' Works together with OnShapeVersionChanged, which treats a block coming from
                ' version "1" specially.
                Return "2"
            End Get
        End Property

        Public Sub New()
            Me.Width = 156
            CreatePorts()
            ' The handler is attached after CreatePorts, so StartIndex and StopIndex bypass
            ' ValidatePortOrder here; only ports inserted later are validated.
            AddHandler InputPorts.Inserted, AddressOf PortsInserted
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            'The new method is more adapated to serialisation in JSON
            'Keep the old method for old projects
            SetShapeCollection(DirectCast(info.GetValue("Shps", GetType(ShapeCollection)), ShapeCollection))
            ' "PageSetup" is preferred; only when it yields nothing is the older "PS" page size
            ' tried.
            Dim oldPageSetup As DrawingDocumentPageSetupInfo = Nothing
            SerializationTools.TryGetElementInSerializationInfo(info, "PageSetup", oldPageSetup, Nothing)
            If oldPageSetup IsNot Nothing Then
                SetPageSetup(oldPageSetup)
            Else
                TryGetPageSizeLegacySerializationInfo(info)
            End If
            'Shapes.Add only the shapes, so link have to be recovered manually
            AddHandler InputPorts.Inserted, AddressOf PortsInserted
            Try
                ' GetValue throws SerializationException when "DP" is absent, which the catch
                ' below absorbs. List entries that are neither exported input nor exported output
                ' ports are skipped.
                Dim lstDP As ArrayList = CType(info.GetValue("DP", GetType(ArrayList)), ArrayList)
                For Each dp As Port In lstDP
                    If TypeOf (dp) Is ExportedInputPort Then
                        ' The Inserted handler is already attached at this point, so each restored
                        ' exported input passes through ValidatePortOrder.
                        InputPorts.Add(dp)
                    ElseIf TypeOf (dp) Is ExportedOutputPort Then
                        OutputPorts.Add(dp)
                    End If
                Next
            Catch sE As System.Runtime.Serialization.SerializationException
                'export ports are not always serialized
            End Try
            ' The fixed inputs are added after the exported ports are restored, and because the
            ' handler is attached, they are validated too.
            CreatePorts()
        End Sub

        Private Sub TryGetPageSizeLegacySerializationInfo(ByVal info As SerializationInfo)
            Dim pageSize As System.Drawing.Size? = Nothing
            SerializationTools.TryGetElementInSerializationInfo(info, "PS", pageSize, Nothing)
            If pageSize.HasValue Then
                ' Only the size is restored, applied to the existing PageSetup object.
                PageSetup.SetSerializedPageSizeValue(pageSize.Value)
            End If
        End Sub

        Protected Overrides Sub CreateProperties()
            MyBase.CreateProperties()
            ' The default False here matches the DefaultValue(False) attribute on DebugEnabled.
            Properties.Add(New BooleanProperty("DebugEnabled", False, False))
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "StartIndex", PortType.Numeric, True, 1))
            Me.InputPorts.Add(New InputPort(Me, "StopIndex", PortType.Numeric, True, 2))
        End Sub

        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)
            ' These keys must stay identical to those read by the deserialization constructor.
            info.AddValue("Shps", Me.Shapes)
            info.AddValue("PageSetup", PageSetup)
            'Save all exported links (the other links can be recreated when re-linking)
            Dim DP As New ArrayList
            ' Inputs and outputs are stored in one list; on load the constructor separates them
            ' again by port type.
            For Each Input As IInputPort In InputPorts
                If TypeOf (Input) Is ExportedInputPort Then
                    DP.Add(Input)
                End If
            Next

            For Each Output As IOutputPort In OutputPorts
                If TypeOf (Output) Is ExportedOutputPort Then
                    DP.Add(Output)
                End If
            Next

            info.AddValue("DP", DP, GetType(ArrayList))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim For2 As New ForLoop
            ' The new ForLoop already has its StartIndex and StopIndex ports and the insertion
            ' handler before the inner content is copied into it.
            CopyCompositeBlockContent(For2)
            CopyShapeProperties(For2)

            Return For2
        End Function

        Protected Overrides Sub OnDevicePlatformChanged(ByVal e As System.EventArgs)
            ' Instead of calling the base OnDevicePlatformChanged, this reassigns the block's own
            ' resources through the base AssignResources, then forwards the event to every inner
            ' shape.
            MyBase.AssignResources()
            For Each shp As Shape In Me.Shapes
                shp.NotifyDevicePlatformChanged(e)
            Next
        End Sub

        Friend Overrides Sub AssignResources()
            ' Only inner shapes that are Blocks receive resources; other shape types are skipped.
            ' DeassignResources below mirrors this.
            MyBase.AssignResources()
            For Each shp As Shape In Me.Shapes
                If TypeOf (shp) Is Block Then
                    CType(shp, Block).AssignResources()
                End If
            Next
        End Sub
        Friend Overrides Sub DeassignResources()
            MyBase.DeassignResources()
            For Each shp As Shape In Me.Shapes
                If TypeOf (shp) Is Block Then
                    CType(shp, Block).DeassignResources()
                End If
            Next
        End Sub

        Private Sub PortsInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IPort))
            ' Every port inserted into InputPorts after subscription is checked by
            ' ValidatePortOrder.
            ValidatePortOrder(e.Element)
        End Sub

        ''' <summary>
        ''' A ForLoop block has been changed. Adjust the values if necessary.
        ''' </summary>
        Protected Overrides Sub OnShapeVersionChanged(ByVal oldVersion As String)
            MyBase.OnShapeVersionChanged(oldVersion)

            ' A block upgraded from version "1" gets DebugEnabled = True, while new blocks default
            ' to False; other old versions are left unchanged.
            If oldVersion = "1" Then
                Me.DebugEnabled = True
            End If
        End Sub

        Friend Overrides Sub SetDocument(ByVal document As IDrawingDocument)
            MyBase.SetDocument(document)

            ' Runs only when the document provides a project. Each inner shape that implements
            ' IMeasurementConvertible takes that project's measurement system.
            If Me.Project Is Nothing = False Then
                For Each m As IMeasurementConvertible In Me.Shapes.OfType(Of IMeasurementConvertible)()
                    m.MeasurementSystem = Me.Project.MeasurementSystem
                Next
            End If
        End Sub
    End Class

    <Serializable()> <ContextualHelp(619)> _
    Public Class ForLoopIndex
        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Loop Info"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("ForLoopNumber")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                ' Unlike the math blocks, this block is placed in BlockCategory.Custom.
                Return BlockCategory.Custom
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OutputOutput() As OutputPort
            Get
                ' These getters look ports up by name, so the strings must match those used in
                ' CreatePorts.
                Return Me.OutputPorts("Output")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property StartIndexOutput() As OutputPort
            Get
                Return Me.OutputPorts("StartIndex")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property EndIndexOutput() As OutputPort
            Get
                Return Me.OutputPorts("EndIndex")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property TotalLoopsOutput() As OutputPort
            Get
                Return Me.OutputPorts("TotalLoops")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property RemainingLoopsOutput() As OutputPort
            Get
                Return Me.OutputPorts("RemainingLoops")
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' Output is the only one of the five ports left visible, as the Visible assignments
            ' below show.
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "StartIndex", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "EndIndex", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "TotalLoops", PortType.Numeric))
            Me.OutputPorts.Add(New OutputPort(Me, "RemainingLoops", PortType.Numeric))

            'Cannot be seen or connected
            Me.StartIndexOutput.Visible = False
            Me.EndIndexOutput.Visible = False
            Me.TotalLoopsOutput.Visible = False
            Me.RemainingLoopsOutput.Visible = False
        End Sub

        Public Overrides Function Clone() As Shape
            ' The default constructor recreates all five ports, including the hidden flags, before
            ' the properties are copied.
            Dim clon As New ForLoopIndex
            CopyShapeProperties(clon)
            Return clon
        End Function
    End Class
End Namespace
