' Implements a block whose input and output ports are generated from a generic-extension resource
' that is chosen through the Index limited-resource property. DeattachFromResource snapshots the
' block state, clears every port and releases the resource. UpdateContent then rebuilds the ports
' from the resource's register relations, restores the saved snapshot when the ports are still
' empty, and applies the project's measurement system. InitializePort gives each port its unit
' conversion, format, default value and visibility from register or bitfield data.
' Measurement-system changes walk the extension's register definitions again and update only the
' ports that carry an SI unit.
Imports System
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Units


Namespace Shapes.Blocks.ShortStack

    <SinglePlatformRequirement("ShortStack")>
    <SinglePlatformRequirement("Template:GenericExtension")>
    <ContextualHelp(1)>
    <Serializable()>
    Public Class ShortStackGenericExtension
        Inherits Block
        Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent, IMeasurementConvertible


#Region "Properties"

#Region "Graphic representation"

        ''' <summary>
        ''' When true, the block manages its own resource assignment. The field is not serialized.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceManagementEnabled As Boolean = True

        ''' <summary>
        ''' Holds the state captured by DeattachFromResource until the next CreatePorts consumes it
        ''' and clears it to Nothing. It is not serialized.
        ''' </summary>
        <NonSerialized()>
        Private m_BackupState As BlockState = Nothing

#End Region

#Region "Block representation"

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                ' With no document or no assigned resource, the name falls back to the generic
                ' display name of the resource type.
                If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
                    Return IndexProperty.Resource.GetDefaultNameToDisplay()
                End If

                Return Configuration.ResourceManager.GetResourceDisplayName(GetType(Model.Configuration.ShortStack.ShortStackGenericExtensionResource))
            End Get
        End Property

        <Browsable(False)>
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

#End Region

#Region "Index"

        Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                ' The "Index" entry is created in CreateProperties, so this returns a value only
                ' after that has run.
                Return Properties("Index")
            End Get
        End Property

        ''' <summary>
        ''' Reads and writes go straight through to IndexProperty.Value; the default of -1 is
        ''' declared through the attribute.
        ''' </summary>
        <Browse(PlatformVisibility.ShortStack)>
        <Category(PropertiesCategories.Platform)>
        <DefaultValue(GetType(Integer), "-1")>
        <Editor("Braretix.Gpl.Editors.PropertyGridEditors.DocumentLimitedResourceEditor, Braretix.Gpl.Editors", "System.Drawing.Design.UITypeEditor, System.Drawing")>
        <DeviceSpecific(True)>
        <DocumentLimitedResourceReference(Configuration.ShortStack.ShortStackGenericExtensionResource.ExtensionTypeNodePath)>
        <DescriptionAttribute("Index.")>
        <TypeConverter(GetType(ConverterEnumerationStringListConverter))>
        Public Property Index As Integer Implements ILimitedResource.Index
            Get
                Return IndexProperty.Value
            End Get
            Set(value As Integer)
                IndexProperty.Value = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property ResourceType As System.Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(Configuration.ShortStack.ShortStackGenericExtensionResource)
            End Get
        End Property

        <Browsable(False)>
        Public Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(value As Boolean)
                m_ResourceManagementEnabled = value
            End Set
        End Property

#End Region

#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()

            ' Clone builds from this constructor, so this width holds until CopyShapeProperties
            ' overwrites it.
            Width = 200
        End Sub


        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region "Overrided methods"

        Protected Overrides Sub CreateProperties()
            MyBase.CreateProperties()

            ' AutoAssign is set immediately after the property is added, before any resource is
            ' attached.
            Properties.Add(New LimitedResourceProperty("Index", GetType(Configuration.ShortStack.ShortStackGenericExtensionResource)))
            IndexProperty.AutoAssign = True
        End Sub

        Public Overrides Function Clone() As Shape
            Dim clonedGenericExtension As ShortStackGenericExtension = New ShortStackGenericExtension()
            CopyShapeProperties(clonedGenericExtension)

            Return clonedGenericExtension
        End Function

#End Region

#Region "Ports"

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("SmartSensorInput")
        End Function


        Public Sub DeattachFromResource(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
            ' The state is captured before the ports are cleared, so CreatePorts can restore it
            ' onto the rebuilt ports.
            m_BackupState = New BlockState(Me)

            InputPorts.Clear()
            OutputPorts.Clear()

            IndexProperty.ReleaseResource()
        End Sub


        ''' <summary>
        ''' A Nothing resource leaves the ports untouched. A resource of another type fails the
        ''' CType cast.
        ''' </summary>
        Public Sub UpdateContent(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
            If resource Is Nothing Then Return

            CreatePorts(CType(resource, Configuration.ShortStack.ShortStackGenericExtensionResource))
        End Sub


        Private Sub CreatePorts(resource As Configuration.ShortStack.ShortStackGenericExtensionResource)
            If resource Is Nothing Then Return

            Dim actualState As BlockState
            ' The backup is used only when the ports are still empty, which is the case after
            ' DeattachFromResource. Otherwise the current live state is snapshotted, so user
            ' changes survive a rebuild done without a detach.
            If m_BackupState IsNot Nothing AndAlso InputPorts.Count = 0 AndAlso OutputPorts.Count = 0 Then
                actualState = m_BackupState
            Else
                actualState = New BlockState(Me)
            End If

            ' The backup is cleared in both branches, so a backup is restored at most once.
            m_BackupState = Nothing

            InputPorts.Clear()
            OutputPorts.Clear()

            ' Each register related to the resource becomes zero, one or more ports, depending on
            ' its data type and direction.
            For Each relation In resource.GetRelationsAsSource(GetType(Configuration.ShortStack.ShortStackGenericExtensionRegisterResource))
                Dim genericRegister = CType(relation.ToResource, Configuration.ShortStack.ShortStackGenericExtensionRegisterResource)

                ' A register with no resource info is deleted from the configuration and produces
                ' no port.
                If genericRegister.RegisterResourceInfo Is Nothing Then
                    genericRegister.Delete()
                    Continue For
                End If

                ' Bit and Update registers give one port per bitfield, named after the bitfield;
                ' every other type gives one port per register, named after the register.
                If genericRegister.DataType = Configuration.Common.GenericExtensionRegisterDataType.Bit OrElse genericRegister.DataType = Configuration.Common.GenericExtensionRegisterDataType.Update Then
                    For Each bitfield In genericRegister.RegisterResourceInfo.Bitfields
                        ' Direction is a flag set tested with And. A register flagged both Output
                        ' and Input gets an output port and an input port with the same name.
                        If (genericRegister.RegisterResourceInfo.Direction And (Configuration.Common.GenericExtensionRegisterDirection.Output)) > 0 Then
                            Dim portGe As New OutputPort(Me, bitfield.Name, PortType.Numeric)
                            InitializePort(portGe, bitfield)
                            OutputPorts.Add(portGe)
                        End If

                        If (genericRegister.RegisterResourceInfo.Direction And (Configuration.Common.GenericExtensionRegisterDirection.Input)) > 0 Then
                            Dim portGe As New InputPort(Me, bitfield.Name, PortType.Numeric, False, 1)
                            InitializePort(portGe, bitfield)
                            InputPorts.Add(portGe)
                        End If
                    Next
                Else
                    If (genericRegister.RegisterResourceInfo.Direction And (Configuration.Common.GenericExtensionRegisterDirection.Output)) > 0 Then
                        Dim portGe As New OutputPort(Me, genericRegister.RegisterResourceInfo.Name, PortType.Numeric)
                        ' The register's own format is set first; InitializePort replaces it when
                        ' the register has an SI unit or an enumeration key.
                        portGe.Format = genericRegister.ResourceFormat

                        InitializePort(portGe, genericRegister.RegisterResourceInfo)
                        OutputPorts.Add(portGe)
                    End If

                    If (genericRegister.RegisterResourceInfo.Direction And (Configuration.Common.GenericExtensionRegisterDirection.Input)) > 0 Then
                        Dim portGe As New InputPort(Me, genericRegister.RegisterResourceInfo.Name, PortType.Numeric, False, 1)
                        InitializePort(portGe, genericRegister.RegisterResourceInfo)

                        InputPorts.Add(portGe)
                    End If
                End If
            Next


            ' The state is restored only after all ports exist, so it is applied to the new port
            ' set.
            actualState.Restore(Me)

            ChangeMeasurementSystem(resource.ResourceManager.Project.MeasurementSystem, resource)
        End Sub


        ''' <summary>
        ''' Applies register or bitfield metadata to a port. A later step can overwrite an earlier
        ''' one; for example, a unit conversion replaces an enumeration scaling conversion.
        ''' </summary>
        Private Sub InitializePort(port As Port, field As Configuration.Common.IGenericExtensionPortInfo)
            If (field.IsEnum AndAlso field.ConversionUnit) Then
                ' The offset sign depends on direction. With ShortStackEnumOffset 3, an output
                ' port gets (1, 3) and an input port gets (1, -3).
                port.Configuration.UnitConversion = New PortScalingConversionInfo(1, If(TypeOf port Is OutputPort, 1, -1) * field.ShortStackEnumOffset)
            End If

            ' A negative SiUnit means the field has no engineering unit. In that case the
            ' enumeration key, if any, decides the format.
            If field.SiUnit >= 0 Then
                If field.ConversionUnit Then
                    port.Configuration.UnitConversion = New PortUnitConversionInfo(CType(field.SiUnit, EngineeringUnits), CType(field.SiUnit, EngineeringUnits), TypeOf port Is InputPort, TypeOf port Is OutputPort)
                End If

                ' Only output ports get a unit format; input ports have their format set to
                ' Nothing.
                port.Format = If(TypeOf port Is OutputPort, New EngineeringUnitsFormat(CType(field.SiUnit, EngineeringUnits)), Nothing)
            ElseIf Not String.IsNullOrEmpty(field.ShortStackEnumKey) Then
                If field.ShortStackEnumKey = "boolean" Then
                    port.Format = New BooleanFormat
                ElseIf field.ShortStackEnumKey.StartsWith("SNVT_") Then
                    port.Format = New DrfFormat(New TypeFormatInfo(field.ShortStackEnumKey))
                Else
                    port.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat(field.ShortStackEnumKey)
                End If
            End If

            ' Default values apply only to input ports, and only when the field asks for one.
            If field.UseDefault AndAlso TypeOf port Is InputPort Then
                CType(port, InputPort).DefaultValue = New DefaultValueInfo(field.DefaultValue)
            End If

            port.Visible = field.InitialVisible
        End Sub

        ''' <summary>
        ''' The assigned resource takes precedence over comingResource. The method does nothing when
        ''' both are Nothing or when no extension info matches the resource's ExtensionId.
        ''' </summary>
        Private Sub ChangeMeasurementSystem(newSystem As MeasurementSystem, comingResource As Configuration.ShortStack.ShortStackGenericExtensionResource)
            If IndexProperty.Resource Is Nothing AndAlso comingResource Is Nothing Then Return

            Dim genericExtensionInfo As Configuration.Common.GenericExtensionInfo = Configuration.Common.GenericExtensionManager.GetGenericExtensionInfo(CInt(CType(If(IndexProperty.Resource IsNot Nothing, IndexProperty.Resource, comingResource), Configuration.ShortStack.ShortStackGenericExtensionResource).ExtensionId.Value))
            If genericExtensionInfo Is Nothing Then Return

            ' This walk mirrors CreatePorts, so ports are found by the same names they were
            ' created with. Only fields with an SI unit are touched.
            For Each genericRegisterInfo As Configuration.Common.GenericExtensionRegisterInfo In genericExtensionInfo.GenericExtensionRegisterDataInfos
                If genericRegisterInfo.DataType = Configuration.Common.GenericExtensionRegisterDataType.Bit OrElse genericRegisterInfo.DataType = Configuration.Common.GenericExtensionRegisterDataType.Update Then
                    For Each bitfield In genericRegisterInfo.Bitfields
                        If bitfield.SiUnit >= 0 Then
                            If (genericRegisterInfo.Direction And Configuration.Common.GenericExtensionRegisterDirection.Output) > 0 Then
                                ' Ports are looked up by name; when the lookup yields Nothing,
                                ' ChangePortMeasurementSystem returns without doing anything.
                                ChangePortMeasurementSystem(OutputPorts(bitfield.Name), newSystem, bitfield.SiUnit)
                            End If
                            If (genericRegisterInfo.Direction And Configuration.Common.GenericExtensionRegisterDirection.Input) > 0 Then
                                ChangePortMeasurementSystem(InputPorts(bitfield.Name), newSystem, bitfield.SiUnit)
                            End If
                        End If
                    Next
                Else
                    If genericRegisterInfo.SiUnit >= 0 Then
                        If (genericRegisterInfo.Direction And Configuration.Common.GenericExtensionRegisterDirection.Output) > 0 Then
                            ChangePortMeasurementSystem(OutputPorts(genericRegisterInfo.Name), newSystem, genericRegisterInfo.SiUnit)
                        End If
                        If (genericRegisterInfo.Direction And Configuration.Common.GenericExtensionRegisterDirection.Input) > 0 Then
                            ChangePortMeasurementSystem(InputPorts(genericRegisterInfo.Name), newSystem, genericRegisterInfo.SiUnit)
                        End If
                    End If
                End If
            Next
        End Sub


        Private Sub ChangePortMeasurementSystem(port As Port, newSystem As MeasurementSystem, unit As EngineeringUnits)
            If port Is Nothing Then Return

            ' An existing unit conversion is switched to newSystem; a port without a conversion
            ' still gets a new format below.
            If port.Configuration IsNot Nothing AndAlso port.Configuration.UnitConversion IsNot Nothing Then
                port.Configuration.UnitConversion.ChangeMeasurementSystem(newSystem)
            End If

            Dim newFormat As New EngineeringUnitsFormat(unit)

            ' The format follows this block's MeasurementSystem property, which reads the project,
            ' rather than newSystem. Under US the base US unit of the unit's group is used;
            ' otherwise the unit itself.
            If MeasurementSystem = MeasurementSystem.US Then
                port.Format = New EngineeringUnitsFormat(newFormat.Units.Group.BaseUsUnit)
            Else
                port.Format = newFormat
            End If
        End Sub


        Private Property MeasurementSystem As MeasurementSystem Implements IMeasurementConvertible.MeasurementSystem
            Get
                ' Without a project the getter returns the enumeration's default value.
                If Project IsNot Nothing Then
                    Return Project.MeasurementSystem
                End If

                Return Nothing
            End Get
            Set(value As MeasurementSystem)
                ' Setting the system re-applies it to the ports of the assigned resource; with no
                ' resource assigned, nothing changes.
                ChangeMeasurementSystem(value, Nothing)
            End Set
        End Property
#End Region
    End Class
End Namespace
