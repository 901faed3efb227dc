' Models a ShortStack floating output block on a diagram, with one numeric Position input and
' numeric outputs for position, number, open/close state, priority and override status, most of
' them hidden. The block is bound to a ShortStackFloatingOutputResource through the
' limited-resource "Index" property. That resource holds a close value and an open value, each of
' which resolves to a ShortStackHardwareOutputResource. When UpdateContent runs with a resource,
' or the format of the Close or Open state port changes, that port's format is copied onto the
' matching hardware output resource. The device platform's HOA support decides whether the
' override ports are program-only.
Option Infer On
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Composites
Imports Braretix.Gpl.Model.Ports
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Attributes
Imports System.ComponentModel


Namespace Shapes.Blocks.ShortStack
    <Serializable(), SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:HardwareOutput"), ContextualHelp(573)> _
    Public Class ShortStackFloatingOutput
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource
        Implements IResourceDrivenContent

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' The block's name is the display name of the resource type, so it is the same for
                ' every instance.
                Return ResourceManager.GetResourceDisplayName(GetType(ShortStackFloatingOutputResource))
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage("FloatingOutput")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Output
            End Get
        End Property

#Region "IResourceManageable"
        ''' <summary>
        ''' Not serialized. Its initializer sets it to True again in each constructor, including the
        ''' deserialization one, and only the ISelfResourceManageable property below reads or writes
        ''' it.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True
        <NonSerialized()> Private m_BackupResourceIndex As Integer = -1

        Private Property ISelfResourceManageable_ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property
#End Region

#Region "Constructors"
        ''' <summary>
        ''' The ports are built first because every format assignment below reaches its port through
        ''' a lookup by name. The Open/Close state ports and the effective outputs get boolean
        ''' formats, the override switches and priorities get named enumeration formats, and the
        ''' potentiometers get a percentage format.
        ''' </summary>
        Public Sub New()
            CreatePorts()

            OpenStateOutput.Format = New BooleanFormat()
            CloseStateOutput.Format = New BooleanFormat()

            OpenOverrideSwitch.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.OverrideSwitch")
            OpenOverridePotentiometer.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Percentage))
            OpenEffectiveOutput.Format = New BooleanFormat()

            CloseOverrideSwitch.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.OverrideSwitch")
            CloseOverridePotentiometer.Format = New EngineeringUnitsFormat(UnitsManager.GetUnit(EngineeringUnits.Percentage))
            CloseEffectiveOutput.Format = New BooleanFormat()

            OpenPriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.Priority")
            ClosePriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.Priority")

            Me.Width = 120
        End Sub

        ''' <summary>
        ''' The deserialization path recreates the same named ports, but unlike the parameterless
        ''' constructor it assigns no formats and no Width here.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        ''' <summary>
        ''' Registers the "Index" property that the IndexProperty accessor fetches under the same
        ''' name, tied to ShortStackFloatingOutputResource. AutoAssign is switched off right after,
        ''' which the hardware input block does not do.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackFloatingOutputResource)))

            IndexProperty.AutoAssign = False
        End Sub

        ''' <summary>
        ''' The port names given here are the keys the accessor properties look up, so renaming a
        ''' string means renaming it in its accessor too. Position is the primary output, and only
        ''' the Position ports and the Close and Open state outputs start visible.
        ''' </summary>
        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "Position", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "Position", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "Close", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "Open", PortType.Numeric, False))
            OutputPorts.Add(New OutputPort(Me, "ClosePriority", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "OpenPriority", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "CloseOverrideSwitch", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "CloseOverridePotentiometer", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "CloseEffectiveOutput", PortType.Numeric))

            OutputPorts.Add(New OutputPort(Me, "OpenOverrideSwitch", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "OpenOverridePotentiometer", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "OpenEffectiveOutput", PortType.Numeric))

            PositionOutput.SetIsPrimary(True) 'Primary

            NumberOutput.Visible = False

            OpenPriorityOutput.Visible = False
            ClosePriorityOutput.Visible = False

            OpenOverrideSwitch.Visible = False
            OpenOverridePotentiometer.Visible = False
            OpenEffectiveOutput.Visible = False

            CloseOverrideSwitch.Visible = False
            CloseOverridePotentiometer.Visible = False
            CloseEffectiveOutput.Visible = False
        End Sub

        ''' <summary>
        ''' True only when the Position input reports a physical connection through the port's
        ''' IsConnectedPhysically.
        ''' </summary>
        Public Function IsPositionInputConnected() As Boolean
            Return PositionInput.IsConnectedPhysically()
        End Function
#End Region

        ''' <summary>
        ''' The copy is built through the parameterless constructor, so its ports and default
        ''' formats exist before CopyShapeProperties is applied to it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim shape As New ShortStackFloatingOutput
            CopyShapeProperties(shape)
            Return shape
        End Function

#Region "ILimitedResource Members"

        ''' <summary>
        ''' Fetches the property that CreateProperties added under "Index"; the Index property below
        ''' reads and writes its Value.
        ''' </summary>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return Properties("Index")
            End Get
        End Property

        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return IndexProperty.Value
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(ShortStackFloatingOutputResource)
            End Get
        End Property

#End Region

#Region "Ports"

        <Browsable(False)> _
        Public ReadOnly Property PositionInput() As InputPort
            Get
                Return Me.InputPorts("Position")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property PositionOutput() As OutputPort
            Get
                Return Me.OutputPorts("Position")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property NumberOutput() As OutputPort
            Get
                Return Me.OutputPorts("Number")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OpenStateOutput() As OutputPort
            Get
                Return Me.OutputPorts("Open")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property CloseStateOutput() As OutputPort
            Get
                Return Me.OutputPorts("Close")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OpenPriorityOutput() As OutputPort
            Get
                Return Me.OutputPorts("OpenPriority")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ClosePriorityOutput() As OutputPort
            Get
                Return Me.OutputPorts("ClosePriority")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OpenOverrideSwitch() As OutputPort
            Get
                Return Me.OutputPorts("OpenOverrideSwitch")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OpenOverridePotentiometer() As OutputPort
            Get
                Return Me.OutputPorts("OpenOverridePotentiometer")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property OpenEffectiveOutput() As OutputPort
            Get
                Return Me.OutputPorts("OpenEffectiveOutput")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property CloseOverrideSwitch() As OutputPort
            Get
                Return Me.OutputPorts("CloseOverrideSwitch")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property CloseOverridePotentiometer() As OutputPort
            Get
                Return Me.OutputPorts("CloseOverridePotentiometer")
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property CloseEffectiveOutput() As OutputPort
            Get
                Return Me.OutputPorts("CloseEffectiveOutput")
            End Get
        End Property

#End Region

        <Browsable(False)> _
        Public ReadOnly Property UseDynamicPortCreation() As Boolean Implements IResourceDrivenContent.UseDynamicPortCreation
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' With no resource the text is "Unconfigured", and when neither hardware output resolves
        ''' it is "Outputs not set"; otherwise both sides are shown, with "Not set" for a missing
        ''' one. For example, a close output whose display index is 3 and no open output give
        ''' "Close: 3  Open: Not set". Close is listed first even though open is looked up first.
        ''' </summary>
        Public Overrides ReadOnly Property ExtraInformation() As String
            Get
                Dim resource As ShortStackFloatingOutputResource = DirectCast(Me.IndexProperty.Resource, ShortStackFloatingOutputResource)
                If resource Is Nothing Then
                    Return "Unconfigured"
                End If

                Dim openResource As ShortStackHardwareOutputResource = resource.GetHardwareOutputResource(CInt(resource.OpenOutput.Value))
                Dim closeResource As ShortStackHardwareOutputResource = resource.GetHardwareOutputResource(CInt(resource.CloseOutput.Value))

                If openResource Is Nothing AndAlso closeResource Is Nothing Then
                    Return "Outputs not set"
                End If

                Dim openText As String
                If openResource Is Nothing Then
                    openText = "Not set"
                Else
                    openText = openResource.GetIndexToDisplay().ToString()
                End If

                Dim closeText As String
                If closeResource Is Nothing Then
                    closeText = "Not set"
                Else
                    closeText = closeResource.GetIndexToDisplay().ToString()
                End If

                Return String.Format("Close: {0}  Open: {1}", closeText, openText)
            End Get
        End Property

        <Browsable(False)> _
        Public Overrides ReadOnly Property Version() As String
            Get
                ' This is the current shape version; OnShapeVersionChanged below acts only when
                ' the old version is "1".
                Return "2"
            End Get
        End Property

#Region "IResourceDrivenContent"

        ''' <summary>
        ''' Releases whatever resource the Index property holds; the resource argument itself is not
        ''' used.
        ''' </summary>
        Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
            IndexProperty.ReleaseResource()
        End Sub

        ''' <summary>
        ''' A Nothing resource leaves everything unchanged. Without HOA support on the resource's
        ''' device platform, all six override, potentiometer and effective-output ports become
        ''' program-only; with it, none of them are. The current Close and Open state port formats
        ''' are then written to the two hardware output resources. The DirectCast throws an
        ''' InvalidCastException if resource is of any other type.
        ''' </summary>
        Public Sub UpdateContent(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            If resource Is Nothing Then Return

            Dim showHoaPorts As Boolean = resource.DevicePlatform.SupportsRequirement("HOA")

            Me.OpenOverrideSwitch.SetProgramOnly(Not showHoaPorts)
            Me.OpenOverridePotentiometer.SetProgramOnly(Not showHoaPorts)
            Me.OpenEffectiveOutput.SetProgramOnly(Not showHoaPorts)

            Me.CloseOverrideSwitch.SetProgramOnly(Not showHoaPorts)
            Me.CloseOverridePotentiometer.SetProgramOnly(Not showHoaPorts)
            Me.CloseEffectiveOutput.SetProgramOnly(Not showHoaPorts)

            Me.ChangeCloseOpenOutputResourceFormat(DirectCast(resource, ShortStackFloatingOutputResource), True, Me.CloseStateOutput.Format)
            Me.ChangeCloseOpenOutputResourceFormat(DirectCast(resource, ShortStackFloatingOutputResource), False, Me.OpenStateOutput.Format)
        End Sub

        ''' <summary>
        ''' Only format changes on the Close or Open state port are forwarded, matched by reference,
        ''' with isCloseOutput chosen by which of the two it is. The resource comes from the Index
        ''' property and may be Nothing, which the helper ignores.
        ''' </summary>
        Protected Overrides Sub OnPortFormatChanged(ByVal e As PortFormatChangedEventArgs)
            MyBase.OnPortFormatChanged(e)

            If e.Port Is Me.CloseStateOutput Then        ' Close
                ChangeCloseOpenOutputResourceFormat(DirectCast(Me.IndexProperty.Resource, ShortStackFloatingOutputResource), True, e.NewFormat)
            ElseIf e.Port Is Me.OpenStateOutput Then   ' Open
                ChangeCloseOpenOutputResourceFormat(DirectCast(Me.IndexProperty.Resource, ShortStackFloatingOutputResource), False, e.NewFormat)
            End If
        End Sub

        ''' <summary>
        ''' Copies newFormat onto the hardware output resource for one side. A side whose output
        ''' value is -1 is skipped, and so is a hardware resource that does not resolve. For
        ''' example, CloseOutput = -1 with isCloseOutput True returns at once, while OpenOutput = 4
        ''' with isCloseOutput False goes on to look up output 4.
        ''' </summary>
        Private Sub ChangeCloseOpenOutputResourceFormat(ByVal resource As ShortStackFloatingOutputResource, ByVal isCloseOutput As Boolean, ByVal newFormat As PortFormat)
            If resource Is Nothing Then Return

            If isCloseOutput AndAlso resource.CloseOutput.Value = -1 Then Return
            If Not isCloseOutput AndAlso resource.OpenOutput.Value = -1 Then Return

            Dim listResource As ShortStackHardwareOutputResource = Nothing

            ' While the shape is deserializing, the hardware output is found by type and index
            ' through the resource manager's GetResourceInfo; otherwise the resource's
            ' GetHardwareOutputResource is used. Both branches then assign the format in the same
            ' way.
            If Me.Deserializing Then
                If isCloseOutput Then
                    listResource = DirectCast(resource.ResourceManager.GetResourceInfo(GetType(ShortStackHardwareOutputResource), CInt(resource.CloseOutput.Value)), ShortStackHardwareOutputResource)
                Else
                    listResource = DirectCast(resource.ResourceManager.GetResourceInfo(GetType(ShortStackHardwareOutputResource), CInt(resource.OpenOutput.Value)), ShortStackHardwareOutputResource)
                End If

                If Not listResource Is Nothing Then
                    listResource.ResourceFormat = newFormat
                End If

            Else
                If isCloseOutput Then
                    listResource = resource.GetHardwareOutputResource(CInt(resource.CloseOutput.Value))
                Else
                    listResource = resource.GetHardwareOutputResource(CInt(resource.OpenOutput.Value))
                End If

                If Not listResource Is Nothing Then
                    listResource.ResourceFormat = newFormat
                End If
            End If
        End Sub
#End Region

#Region "Obsolete"

#Region "Version 1 to 2 : Change type of shape (moved to secondary shape level)"

        ''' <summary>
        ''' The base handling runs first. A shape coming from version "1" then gets the same
        ''' priority enumeration format on both priority ports that the parameterless constructor
        ''' gives to new shapes.
        ''' </summary>
        Protected Overrides Sub OnShapeVersionChanged(ByVal oldVersion As String)
            MyBase.OnShapeVersionChanged(oldVersion)

            If oldVersion = "1" Then
                OpenPriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.Priority")
                ClosePriorityOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.Priority")
            End If
        End Sub

#End Region

#End Region
    End Class
End Namespace
