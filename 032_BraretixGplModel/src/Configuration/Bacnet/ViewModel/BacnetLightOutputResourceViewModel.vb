' Presents a BACnet light output in the configuration view, over either the light output resource
' or its BACnet object resource. InitializeViewProperties picks one of two branches by the model's
' type and binds each view property to a model property under a key, and the keyed getters below
' read those entries back from Properties. The BACnet object type follows the output type: binary
' for 230 V lights, analog for everything else. The COV increment's base unit follows the object
' unit, kept in step by a ValueChanged handler on the object resource that Dispose detaches.
' ConfigureProperties runs when a matching module output description is found and makes the COV
' settings browsable.
#Region "Imports"
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
#End Region

Namespace Configuration.Bacnet.ViewModel
    ''' <summary>
    ''' Represents a BacnetLightOutputResource view model
    ''' </summary>
    <ResourceBlockInfo(GetType(BacnetLightOutput))>
    Public Class BacnetLightOutputResourceViewModel
        Inherits BacnetResourceViewModel
        Implements ICovSubscribableObject
#Region "Properties"


#Region "Object management"
        ''' <summary>
        ''' Set by ConfigureProperties to the module output description whose properties were last
        ''' applied to this view model.
        ''' </summary>
        Private m_LightOutputInfo As LightOutputInfo

        ''' <summary>
        ''' The BACnet object behind this view, assigned in both branches of
        ''' InitializeViewProperties; its ObjectUnit carries the ValueChanged subscription that
        ''' Dispose removes.
        ''' </summary>
        Private m_ObjectResource As BacnetLightOutputObjectResource

        ''' <summary>
        ''' Gets the object instance
        ''' </summary>
        ''' <value>
        ''' The value of the object instance.
        ''' </value>
        Public ReadOnly Property ObjectInstance As Integer
            Get
                ' When the model is already the BACnet object, its identifier is used directly;
                ' otherwise the model must be a light output, and its object resource supplies the
                ' identifier.
                Dim objectResource As BacnetObjectResource = TryCast(ModelResource, BacnetObjectResource)

                ' CType throws InvalidCastException if the model is neither kind of resource.
                If objectResource Is Nothing Then objectResource = CType(ModelResource, BacnetLightOutputResource).GetObjectResource()

                Return objectResource.GetObjectIdentifier().InstanceId
            End Get
        End Property

#End Region


#Region "Cov Subscribable object properties"
        ''' <summary>
        ''' Gets the minimum time between COV notifications of the object.
        ''' </summary>
        ''' <value>
        ''' The <see cref="Shared.Properties.ObjectProperty"/> object containing the duration used for in COVs.
        ''' </value>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                ' Contains is checked first, so a view model that never registered the COV
                ' property yields Nothing through the interface.
                Return If(Properties.Contains("CovMinSendTime"), Properties("CovMinSendTime"), Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Gets the maximum duration between two COV notifications for two successive values of the object.
        ''' </summary>
        ''' <value>
        ''' The <see cref="GenericProperty(Of PropertyWithUnitsDataType)"/> object containing the <see cref="PropertyWithUnitsDataType"/>
        ''' having a <see cref="TimeSpan"/> representing the COV period
        ''' </value>
        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                Return If(Properties.Contains("CovPeriod"), Properties("CovPeriod"), Nothing)
            End Get
        End Property
#End Region

        ''' <summary>
        ''' ModuleNumber, OutputNumber, DimmingManagement, FadeTime, DefaultAction, ReverseAction,
        ''' TypeId, ProgrammerName and ModuleIdentifier are registered only by the light output
        ''' branch of InitializeViewProperties; the object resource branch never adds these keys.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ModuleNumber As GenericProperty(Of Integer)
            Get
                Return CType(Properties("ModuleNumber"), GenericProperty(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property OutputNumber As GenericProperty(Of Integer)
            Get
                Return CType(Properties("OutputNumber"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Registered in both branches; in the object resource branch it is bound to the owning
        ''' light output's OutputType.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OutputType As GenericProperty(Of LightAndSunblindOutputType)
            Get
                Return CType(Properties("OutputType"), GenericProperty(Of LightAndSunblindOutputType))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property FadeTime As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("FadeTime"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DimmingManagement As GenericProperty(Of Integer)
            Get
                Return CType(Properties("DimmingManagement"), GenericProperty(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property DefaultAction As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("DefaultAction"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ReverseAction As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("ReverseAction"), GenericProperty(Of Boolean))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TypeId As GenericProperty(Of Integer)
            Get
                Return CType(Properties("TypeId"), GenericProperty(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ProgrammerName As GenericProperty(Of String)
            Get
                Return CType(Properties("ProgrammerName"), GenericProperty(Of String))
            End Get
        End Property

        <Browsable(False)>
        <DefaultValue(-1)>
        Public ReadOnly Property ModuleIdentifier As GenericProperty(Of Integer)
            Get
                Return CType(Properties("ModuleIdentifier"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Derived from the output type. For example, Light230V gives BinaryOutput, while
        ''' LightDimming0_10V or LightDALI gives AnalogOutput.
        ''' </summary>
        Public ReadOnly Property ObjectType As ObjectType
            Get
                Return If(OutputType.Value = LightAndSunblindOutputType.Light230V, ObjectType.BinaryOutput, ObjectType.AnalogOutput)
            End Get
        End Property

#Region "Common properties"
        ''' <summary>
        ''' Hidden by default; ConfigureProperties makes it browsable only for 0-10 V dimming and
        ''' DALI outputs.
        ''' </summary>
        <Browsable(False)>
        <Category("BACnet Properties")>
        <DisplayName("Object unit")>
        <DefaultValue(Units.EngineeringUnits.PERCENT)>
        <ValueRepresentation((ValueRepresentation.User))>
        Public ReadOnly Property ObjectUnit As GenericProperty(Of Units.EngineeringUnits)
            Get
                Return CType(Properties("ObjectUnit"), GenericProperty(Of Units.EngineeringUnits))
            End Get
        End Property

        ''' <summary>
        ''' Hidden by default; ConfigureProperties makes this and CovPeriod browsable for any output
        ''' whose module description is found.
        ''' </summary>
        <Browsable(False)>
        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        <Range(0, UInt16.MaxValue)>
        Public ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <DefaultValue(300)>
        <Range(0, UInt16.MaxValue)>
        Public ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovPeriod"), PropertyWithUnits(Of Integer))
            End Get
        End Property


        ''' <summary>
        ''' Its base unit is the object unit, reassigned by UpdateUnits each time the object unit
        ''' changes.
        ''' </summary>
        <Browsable(False)>
        <Category("BACnet Properties")>
        <DisplayName("COV increment")>
        <DefaultValue(1)>
        Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
            Get
                Return CType(Properties("CovIncrement"), PropertyWithUnits(Of Single))
            End Get
        End Property


        <DisplayName("Object name")>
        <Category("General")>
        <MaxLength(32)>
        Public ReadOnly Property ObjectName As GenericProperty(Of String)
            Get
                Return CType(Properties("ObjectName"), GenericProperty(Of String))
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Computed rather than stored: registered with no model reference, its value comes from
        ''' GetFormattedOutputType.
        ''' </summary>
        <SerializableProperty(False)>
        <Browsable(False)>
        <XmlVisible(False)>
        <Reportable(True, "Type")>
        Private ReadOnly Property ReportableType As CustomGenericProperty(Of String)
            Get
                Return CType(Properties("ReportableType"), CustomGenericProperty(Of String))
            End Get
        End Property


        <DisplayName("Object instance")>
        <ReadOnlyProperty(True)>
        <Category("BACnet Properties")>
        <BindableProperty(False)>
        <XmlVisible(False)>
        <SerializableProperty(False)>
        Public ReadOnly Property BacnetObjectInstanceProperty As ReflectionMemberProperty(Of Integer)
            Get
                ' Registered in InitializeViewProperties as a reflection view onto the
                ' ObjectInstance member; it is read-only and is not serialized.
                Return CType(Me.Properties("BacnetObjectInstanceProperty"), ReflectionMemberProperty(Of Integer))
            End Get
        End Property

        <DisplayName("Object type")>
        <ReadOnlyProperty(True)>
        <Category("BACnet Properties")>
        <BindableProperty(False)>
        <XmlVisible(False)>
        <SerializableProperty(False)>
        Public ReadOnly Property BacnetObjectTypeProperty As ReflectionMemberProperty(Of ObjectType)
            Get
                ' Reflection view onto the ObjectType member, so it changes with OutputType
                ' without having its own storage.
                Return CType(Me.Properties("BacnetObjectTypeProperty"), ReflectionMemberProperty(Of ObjectType))
            End Get
        End Property


#End Region

#Region "Methods"

        Public Sub New(owner As AdvancedConfigurableResource)
            MyBase.New(owner)
        End Sub

        Protected Overrides Sub InitializeViewProperties()

            ' The base registrations run before this class adds its own properties to Properties.
            MyBase.InitializeViewProperties()

            'Add object type and object instance
            Me.AddProperty(New ReflectionMemberProperty(Of ObjectType)(Me, "BacnetObjectTypeProperty", "ObjectType"))
            Me.AddProperty(New ReflectionMemberProperty(Of Integer)(Me, "BacnetObjectInstanceProperty", "ObjectInstance"))
            ' The instance is offered as a single-choice list, so the editor can show only the
            ' current value.
            BacnetObjectInstanceProperty.AddAttribute(New CustomEnumProviderAttribute(Function() GetObjectInstanceValue()))

            ' An object resource model takes only the COV, unit and name settings. Anything else
            ' is treated as a light output, which also carries the module and output settings.
            If TypeOf ModelResource Is BacnetLightOutputObjectResource Then
                Dim objectResource As BacnetLightOutputObjectResource = CType(ModelResource, BacnetLightOutputObjectResource)
                m_ObjectResource = objectResource

                AddViewModelPropertyWithReference(objectResource.ObjectName, New GenericProperty(Of String)(Me, "ObjectName", ModelResource.Name), New CategoryAttribute("General"), New DisplayNameAttribute("Object name"), New MaxLengthAttribute(32))
                AddViewModelPropertyWithReference(objectResource.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", Units.UnitsManager.GetUnit(Units.EngineeringUnits.SECONDS)))
                AddViewModelPropertyWithReference(objectResource.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", Units.UnitsManager.GetUnit(Units.EngineeringUnits.SECONDS)))
                AddViewModelPropertyWithReference(objectResource.CovIncrement, New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
                AddViewModelPropertyWithReference(objectResource.ObjectUnit, New GenericProperty(Of Units.EngineeringUnits)(Me, "ObjectUnit"))
                ' The output type, which ObjectType and the report read, is the owning light output's.
                AddViewModelPropertyWithReference(CType(objectResource.GetRelationsAsTarget(GetType(BacnetLightOutputResource))(0).FromResource, BacnetLightOutputResource).OutputType, New GenericProperty(Of LightAndSunblindOutputType)(Me, "OutputType"))


            Else
                ' CType throws InvalidCastException if the model is not a light output resource.
                Dim resource As BacnetLightOutputResource = CType(ModelResource, BacnetLightOutputResource)
                m_ObjectResource = resource.GetObjectResource()

                AddViewModelPropertyWithReference(m_ObjectResource.ObjectName, New GenericProperty(Of String)(Me, "ObjectName", ModelResource.Name), New CategoryAttribute("General"), New DisplayNameAttribute("Object name"), New MaxLengthAttribute(32))
                AddViewModelPropertyWithReference(resource.ModuleNumber, New GenericProperty(Of Integer)(Me, "ModuleNumber"))
                AddViewModelPropertyWithReference(resource.OutputNumber, New GenericProperty(Of Integer)(Me, "OutputNumber"))
                AddViewModelPropertyWithReference(resource.OutputType, New GenericProperty(Of LightAndSunblindOutputType)(Me, "OutputType"))
                AddViewModelPropertyWithReference(resource.DimmingManagement, New GenericProperty(Of Integer)(Me, "DimmingManagement"))
                AddViewModelPropertyWithReference(resource.FadeTime, New PropertyWithUnits(Of Single)(Me, "FadeTime"))
                AddViewModelPropertyWithReference(resource.DefaultAction, New PropertyWithUnits(Of Single)(Me, "DefaultAction"))
                AddViewModelPropertyWithReference(resource.ReverseAction, New GenericProperty(Of Boolean)(Me, "ReverseAction"))

                AddViewModelPropertyWithReference(m_ObjectResource.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", Units.UnitsManager.GetUnit(Units.EngineeringUnits.SECONDS)))
                AddViewModelPropertyWithReference(m_ObjectResource.CovPeriod, New PropertyWithUnits(Of Integer)(Me, "CovPeriod", Units.UnitsManager.GetUnit(Units.EngineeringUnits.SECONDS)))
                AddViewModelPropertyWithReference(m_ObjectResource.CovIncrement, New PropertyWithUnits(Of Single)(Me, "CovIncrement"))
                AddViewModelPropertyWithReference(m_ObjectResource.ObjectUnit, New GenericProperty(Of Units.EngineeringUnits)(Me, "ObjectUnit"))


                AddViewModelPropertyWithReference(resource.ProgrammerName, New GenericProperty(Of String)(Me, "ProgrammerName"))
                AddViewModelPropertyWithReference(resource.TypeId, New GenericProperty(Of Integer)(Me, "TypeId"))
                AddViewModelPropertyWithReference(resource.ModuleIdentifier, New GenericProperty(Of Integer)(Me, "ModuleIdentifier"))

                ' The module description is looked up by the stored identifier. When no module
                ' matches, ConfigureProperties is not called, so the Browsable(True) attributes it
                ' adds are never applied.
                Dim [module] As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(CType(resource.ModuleIdentifier.Value, Int32))
                If [module] IsNot Nothing Then
                    ' The output is matched on ProgrammerName, ignoring case. SingleOrDefault
                    ' gives Nothing when no output has that name and throws
                    ' InvalidOperationException when more than one does.
                    Dim lightInfo As LightOutputInfo = [module].LightOutputs.SingleOrDefault(Function(info As LightOutputInfo) info.Name.Equals(ProgrammerName.Value, StringComparison.InvariantCultureIgnoreCase))
                    If lightInfo IsNot Nothing Then
                        ConfigureProperties(lightInfo)
                    End If
                End If
            End If

            ' Handled here so that unit edits made on the object resource reach CovIncrement;
            ' Dispose removes this handler from the same m_ObjectResource.
            AddHandler m_ObjectResource.ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged

            ' Nothing is passed as the model reference because the value is produced by
            ' GetFormattedOutputType on demand.
            AddViewModelPropertyWithReference(Nothing, New CustomGenericProperty(Of String)(Me, "ReportableType", AddressOf GetFormattedOutputType))

            ' This runs after both branches, because only then are the three COV properties
            ' guaranteed to be in Properties.
            CovPeriod.FreezeUnits = True
            CovMinSendTime.FreezeUnits = True
            CovIncrement.FreezeUnits = True

            ' Sets CovIncrement's base unit from the object unit right away, without waiting for
            ' the first change notification.
            Me.UpdateUnits()
        End Sub


        ''' <summary>
        ''' Uses the first module relation pointing at this resource and returns an empty string
        ''' when there is none.
        ''' </summary>
        Function GetModuleNameToDisplay() As String
            Dim relations As List(Of ResourceRelationship) = ModelResource.GetRelationsAsTarget(GetType(BacnetLightAndSunblindModuleResource))
            Return If(relations.Count > 0, relations(0).FromResource.Name, String.Empty)
        End Function

        Private Function GetModuleNumber() As Integer
            Dim relations As List(Of ResourceRelationship) = ModelResource.GetRelationsAsTarget(GetType(BacnetLightAndSunblindModuleResource))
            If relations.Count > 0 Then
                ' Converts the zero-based index to a one-based number, so a module at Index 2
                ' gives 3. When no module relation exists the result is 0.
                Return relations(0).FromResource.Index + 1
            End If

            Return 0
        End Function

        Private Function GetFormattedOutputType() As String
            ' Returns the description text of the current OutputType enum member, as used by the
            ' report column.
            Return EnumTools.GetEnumMemberDescription(OutputType.ValueType, OutputType.Value)
        End Function

        ''' <summary>
        ''' Configure properties depending of the given info.
        ''' </summary>
        ''' <param name="lightOutputInfo">The light output info.</param>
        Public Sub ConfigureProperties(lightOutputInfo As LightOutputInfo)
            m_LightOutputInfo = lightOutputInfo
            ' The helper applies the module's light output property settings to this view model
            ' before the browsable overrides below.
            BacnetLightAndSunblindResourceHelper.ConfigureProperties(Me, lightOutputInfo.LightOutputProperties)
            CovMinSendTime.AddAttribute(New BrowsableAttribute(True), True)
            CovPeriod.AddAttribute(New BrowsableAttribute(True), True)
            ' Increment and unit are shown only for dimmable outputs; other output types keep
            ' their default Browsable(False).
            If OutputType.Value = LightAndSunblindOutputType.LightDimming0_10V OrElse OutputType.Value = LightAndSunblindOutputType.LightDALI Then
                CovIncrement.AddAttribute(New BrowsableAttribute(True), True)
                ObjectUnit.AddAttribute(New BrowsableAttribute(True), True)
            End If
            ' Reapplied after the attribute changes so that the newly browsable properties display
            ' in the project's measurement system.
            ChangeMeasurementSystem(ModelResource.Project.MeasurementSystem)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' The null check covers a view model disposed before InitializeViewProperties set the
            ' field.
            If m_ObjectResource IsNot Nothing Then
                RemoveHandler m_ObjectResource.ObjectUnit.ValueChanged, AddressOf OnObjectUnitChanged
            End If

            MyBase.Dispose(disposing)
        End Sub

        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Dim shouldUpdateUnits As Boolean = True
            MyBase.OnModelResourcePropertyChanged(sender, e)

            ' Because True is compared with the result of Equals, units are updated only when the
            ' changed property is named ObjectUnit.
            If shouldUpdateUnits = e.PropertyName.Equals("ObjectUnit") Then
                UpdateUnits()
            End If
        End Sub

        ''' <summary>
        ''' Raised by the object resource's ObjectUnit, which covers unit changes that are not
        ''' routed through OnModelResourcePropertyChanged.
        ''' </summary>
        Private Sub OnObjectUnitChanged(sender As Object, e As PropertyValueChangedEventArgs)
            UpdateUnits()
        End Sub

        Private Sub UpdateUnits()
            'Update units
            UpdateDefaultUnit(UnitFromObject())
        End Sub

        Private Sub UpdateDefaultUnit(unit As Units.Unit)
            CovIncrement.SetBaseUnits(unit)
        End Sub

        Private Function UnitFromObject() As Units.Unit
            Dim result As Units.Unit = Nothing
            ' NO_UNITS maps to Nothing, so CovIncrement then gets Nothing as its base unit; any
            ' other value is resolved through UnitsManager.
            If Not ObjectUnit.Value = Units.EngineeringUnits.NO_UNITS Then
                result = Units.UnitsManager.GetUnit(ObjectUnit.Value)
            End If
            Return result
        End Function

        Private Function GetModelObjectResource() As BacnetObjectResource
            Dim modelObjectResource As BacnetObjectResource
            modelObjectResource = TryCast(ModelResource, BacnetObjectResource)
            ' Same resolution rule as ObjectInstance: use the model directly if it is an object
            ' resource, otherwise take the light output's object resource.
            If modelObjectResource Is Nothing Then modelObjectResource = CType(ModelResource, BacnetLightOutputResource).GetObjectResource()

            Return modelObjectResource
        End Function

        Private Function GetObjectInstanceValue() As List(Of PropertyEnumMember)

            ' Builds one member whose value is the instance and whose text is its string form, for
            ' example 12 and "12".
            Return New List(Of PropertyEnumMember) From {New PropertyEnumMember(ObjectInstance, ObjectInstance.ToString)}
        End Function
#End Region

    End Class
End Namespace
