' Builds a variable block whose ports are generated at run time from a generic-extension
' definition. The block holds an auto-assigned Index property bound to an
' IPGenericExtensionResource. When that resource updates the block, CreatePorts looks up the
' extension by the resource's ExtensionId and creates number ports for each register, or for each
' bitfield of bit and update registers, in every direction the register allows. InitializePort
' gives each port its conversion, format, default and visibility, and a saved BlockState is
' restored onto the new ports. Measurement-system changes walk the same definition again to
' refresh ports that carry an SI unit.
Imports Braretix.Network.Data.IP.Entities.Bacnet.Sensor
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.PointConfiguration
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration.IP
Imports System.Drawing
Imports System.Runtime.Serialization

Namespace Shapes.Blocks.IP
    <System.SerializableAttribute(), SinglePlatformRequirement("IP"), ContextualHelpAttribute(ContextualHelpId.GenericModbusExtension), SinglePlatformRequirementAttribute("Template:GenericExtension")>
    Public Class IPGenericExtension
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent, IMeasurementConvertible

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' While the block is in a document and has an attached resource, the name comes
                ' from that resource; otherwise it falls back to the display name of the resource
                ' type.
                If MyBase.Document IsNot Nothing AndAlso Me.IndexProperty.Resource IsNot Nothing Then
                    Return Me.IndexProperty.Resource.GetDefaultNameToDisplay()
                Else
                    Return ResourceManager.GetResourceDisplayName(GetType(IPGenericExtensionResource))
                End If
            End Get
        End Property

#Region "ILimitedResource Interface"
        Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Category As BlockCategory
            Get
                Return BlockCategory.Variable
            End Get
        End Property

        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return CType(MyBase.Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(value As Integer)
                Me.IndexProperty.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Overridable so a derived block can bind the Index property to another resource type,
        ''' because CreateProperties passes this type to the LimitedResourceProperty.
        ''' </summary>
        Public Overridable ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(IPGenericExtensionResource)
            End Get
        End Property

        <NonSerialized>
        Private m_ResourceManagementEnabled As Boolean = True
        Public Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Subclasses can return False to stop InitializePort from attaching the enum offset
        ''' conversion; the next property does the same for SI unit conversion.
        ''' </summary>
        Protected Overridable ReadOnly Property UseEnumPortUnitConversion As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable ReadOnly Property UseSiUnitPortUnitConversion As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New()
            MyBase.New()
            Me.Width = 200
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub CreateProperties()
            MyBase.Properties.Add(New LimitedResourceProperty("Index", Me.ResourceType))
            Me.IndexProperty.AutoAssign = True
        End Sub

        Public Overrides Function Clone() As Shape
            Dim newShape As New IPGenericExtension
            Me.CopyShapeProperties(newShape)
            Return newShape
        End Function

        Protected Overrides Function InternalGetImage() As Image
            Return Shape.GetBlockImage(NameOf(SmartSensorInput))
        End Function

        <NonSerialized>
        Private m_BackupState As BlockState = Nothing
        Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
            ' The snapshot is taken before the ports are cleared, so it still reflects them. The
            ' block is then left without ports and without a resource until UpdateContent rebuilds
            ' them.
            m_BackupState = New BlockState(Me)

            MyBase.InputPorts.Clear()
            MyBase.OutputPorts.Clear()

            IndexProperty.ReleaseResource()
        End Sub

        Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            ' A Nothing resource leaves the ports as they are; any other resource must be an
            ' IPGenericExtensionResource, or the CType cast throws.
            If resource IsNot Nothing Then
                Me.CreatePorts(CType(resource, IPGenericExtensionResource))
            End If
        End Sub

        Private Sub CreatePorts(resource As IPGenericExtensionResource)
            If resource IsNot Nothing Then
                ' If no extension matches the id, nothing below runs: the ports stay as they are
                ' and m_BackupState is kept for a later rebuild.
                Dim ext = Configuration.Common.GenericExtensionManager.GetGenericExtensionInfo(resource.ExtensionId.Value)
                If ext IsNot Nothing Then
                    Dim backupState As BlockState
                    ' The detach snapshot is used only while both port collections are still
                    ' empty. For example, a detach followed by an update restores the state from
                    ' before the detach, but a second update on a populated block snapshots the
                    ' ports it is about to replace.
                    If m_BackupState IsNot Nothing AndAlso MyBase.InputPorts.Count = 0 AndAlso MyBase.OutputPorts.Count = 0 Then
                        backupState = m_BackupState
                    Else
                        backupState = New BlockState(Me)
                    End If
                    m_BackupState = Nothing

                    MyBase.InputPorts.Clear()
                    MyBase.OutputPorts.Clear()

                    For Each point In ext.GenericExtensionRegisterDataInfos
                        ' Bit and update registers expand into one port per bitfield, named after
                        ' the bitfield; every other register gives one port named after the
                        ' register. Direction is tested as flags, so a register with both the
                        ' Input and Output bits yields an input and an output of the same name,
                        ' and one with neither yields no port.
                        If point.DataType = Configuration.Common.GenericExtensionRegisterDataType.Bit OrElse point.DataType = Configuration.Common.GenericExtensionRegisterDataType.Update Then
                            'create a port per bitfield
                            For Each bitfield In point.Bitfields
                                'create outputs
                                If (point.Direction And Configuration.Common.GenericExtensionRegisterDirection.Output) > 0 Then
                                    Dim port = New OutputPort(Me, bitfield.Name, PortType.Number)
                                    InitializePort(port, bitfield)
                                    MyBase.OutputPorts.Add(port)
                                End If
                                'create inputs
                                If (point.Direction And Configuration.Common.GenericExtensionRegisterDirection.Input) > 0 Then
                                    Dim port As New InputPort(Me, bitfield.Name, PortType.Number, False)
                                    InitializePort(port, bitfield)
                                    MyBase.InputPorts.Add(port)
                                End If
                            Next
                        Else
                            'create outputs
                            If (point.Direction And Configuration.Common.GenericExtensionRegisterDirection.Output) > 0 Then
                                Dim port = New OutputPort(Me, point.Name, PortType.Number)
                                InitializePort(port, point)
                                MyBase.OutputPorts.Add(port)
                            End If
                            'create inputs
                            If (point.Direction And Configuration.Common.GenericExtensionRegisterDirection.Input) > 0 Then
                                Dim port As New InputPort(Me, point.Name, PortType.Number, False)
                                InitializePort(port, point)
                                MyBase.InputPorts.Add(port)
                            End If
                        End If
                    Next

                    ' The state is restored only after all new ports exist, so it is reapplied
                    ' onto the rebuilt port set.
                    backupState.Restore(Me)

                    ' Passing the resource makes ChangeMeasurementSystem use this extension id
                    ' directly instead of reading it from IndexProperty.
                    Me.ChangeMeasurementSystem(resource.ResourceManager.Project.MeasurementSystem, resource)
                End If
            End If
        End Sub

        Private Sub InitializePort(port As Port, field As Braretix.Gpl.Model.Configuration.Common.IGenericExtensionPortInfo)
            ' Enum fields get a scaling conversion with factor 1, using BacnetEnumOffset as the
            ' offset on outputs and its negation on inputs. With an offset of 1, an output gets +1
            ' and an input gets -1, so the two directions mirror each other.
            If UseEnumPortUnitConversion AndAlso field.IsEnum Then
                port.Configuration.UnitConversion = New PortScalingConversionInfo(1, If(TypeOf port Is OutputPort, 1, -1) * CType(field.BacnetEnumOffset, Integer))
            End If

            ' Only a non-negative SiUnit counts as a unit. When conversion applies, the unit
            ' conversion replaces any enum conversion set above. Only output ports get an
            ' engineering-units format, and input formats are set to Nothing.
            If field.SiUnit >= 0 Then
                If UseSiUnitPortUnitConversion AndAlso field.ConversionUnit Then
                    port.Configuration.UnitConversion = New PortUnitConversionInfo(CType(field.SiUnit, EngineeringUnits), CType(field.SiUnit, EngineeringUnits),
                                                                                  CBool(TypeOf port Is InputPort), CBool(TypeOf port Is OutputPort))
                End If
                port.Format = If(TypeOf port Is OutputPort, New EngineeringUnitsFormat(CType(field.SiUnit, EngineeringUnits)), Nothing)
            ElseIf Not String.IsNullOrEmpty(field.BacnetEnumKey) Then
                port.Format = If(field.BacnetEnumKey <> "boolean",
                                    CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat(field.BacnetEnumKey),
                                    CType(New BooleanFormat, PortFormat))
            End If

            If field.UseDefault AndAlso TypeOf port Is InputPort Then
                CType(port, InputPort).DefaultValue = New DefaultValueInfo(CDbl(field.DefaultValue))
            End If

            port.Visible = field.InitialVisible
        End Sub

        Private Sub ChangeMeasurementSystem(newSystem As MeasurementSystem, Optional resource As IPGenericExtensionResource = Nothing)
            ' The extension id comes from the passed resource first, then from the attached
            ' resource, and stays -1 when neither exists. The walk below runs only if
            ' GetGenericExtensionInfo returns an extension for that id.
            Dim extensionI As Integer = -1
            If resource IsNot Nothing Then
                extensionI = resource.ExtensionId.Value
            ElseIf Me.IndexProperty.Resource IsNot Nothing Then
                extensionI = CType(Me.IndexProperty.Resource, IPGenericExtensionResource).ExtensionId.Value
            End If
            Dim ext = Configuration.Common.GenericExtensionManager.GetGenericExtensionInfo(extensionI)
            If ext IsNot Nothing Then
                ' Mirrors the traversal in CreatePorts so the same port names are found, but only
                ' fields with a non-negative SiUnit are touched; enum and unitless ports keep
                ' their formats.
                For Each point In ext.GenericExtensionRegisterDataInfos
                    If point.DataType = Configuration.Common.GenericExtensionRegisterDataType.Bit OrElse point.DataType = Configuration.Common.GenericExtensionRegisterDataType.Update Then
                        'create a port per bitfield
                        For Each bitfield In point.Bitfields
                            If bitfield.SiUnit >= 0 Then
                                'create outputs
                                If (point.Direction And Configuration.Common.GenericExtensionRegisterDirection.Output) > 0 Then
                                    Me.ChangePortMeasurementSystem(CType(Me.OutputPorts(bitfield.Name), Port), newSystem, CType(bitfield.SiUnit, EngineeringUnits))
                                End If
                                'create inputs
                                If (point.Direction And Configuration.Common.GenericExtensionRegisterDirection.Input) > 0 Then
                                    Me.ChangePortMeasurementSystem(CType(Me.InputPorts(bitfield.Name), Port), newSystem, CType(bitfield.SiUnit, EngineeringUnits))
                                End If
                            End If
                        Next
                    Else
                        If point.SiUnit >= 0 Then
                            'create outputs
                            If (point.Direction And Configuration.Common.GenericExtensionRegisterDirection.Output) > 0 Then
                                Me.ChangePortMeasurementSystem(CType(Me.OutputPorts(point.Name), Port), newSystem, CType(point.SiUnit, EngineeringUnits))
                            End If
                            'create inputs
                            If (point.Direction And Configuration.Common.GenericExtensionRegisterDirection.Input) > 0 Then
                                Me.ChangePortMeasurementSystem(CType(Me.InputPorts(point.Name), Port), newSystem, CType(point.SiUnit, EngineeringUnits))
                            End If
                        End If
                    End If
                Next
            End If
        End Sub

        Private Sub ChangePortMeasurementSystem(port As Port, newSystem As MeasurementSystem, unit As EngineeringUnits)
            If port IsNot Nothing Then
                ' An existing unit conversion is switched to the new system; ports without one
                ' only get a new format.
                If port.Configuration IsNot Nothing AndAlso port.Configuration.UnitConversion IsNot Nothing Then
                    port.Configuration.UnitConversion.ChangeMeasurementSystem(newSystem)
                End If
                Dim format As New EngineeringUnitsFormat(unit)
                ' The format follows the block's MeasurementSystem property, which reads the
                ' project's system. Under US the unit is replaced by the base US unit of its
                ' group, and any other value, including Unknown when there is no project, keeps
                ' the given unit.
                If Me.MeasurementSystem = MeasurementSystem.US Then
                    port.Format = New EngineeringUnitsFormat(format.Units.Group.BaseUsUnit)
                Else
                    port.Format = format
                End If
            End If
        End Sub

#Region "IMeasurementConvertible Interface"
        ' Provide a concrete implementation of the IMeasurementConvertible interface. For all
        ' conversions, the IMeasurementConvertible.MeasurementSystem is coming directly from
        ' the top level block.
        ' Only the resources will be auto-magically adjusted therefore we must explicitly adjust
        ' the I/O ports
        Private Property MeasurementSystem As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                If Me.Project IsNot Nothing Then
                    Return Me.Project.MeasurementSystem
                Else
                    Return MeasurementSystem.Unknown
                End If
            End Get
            Set(value As MeasurementSystem)
                ' The setter stores nothing; it only reapplies conversions and formats to the
                ' ports, taking the extension id from the attached resource.
                Me.ChangeMeasurementSystem(value)
            End Set
        End Property
#End Region

    End Class

End Namespace
