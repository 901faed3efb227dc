' Builds the property-grid view of one input of a light-and-sunblind module and exposes it as a
' BACnet multi-state input that can be subscribed for COV. InitializeViewProperties binds view
' properties to the model in one of two ways. If the model resource is the object resource itself,
' it binds only the name and the COV times. Otherwise it treats the model resource as the module
' input and also binds its module and input data. The property getters look up those view
' properties by the same names later, and ConfigureProperties lets module-specific definitions
' restyle them after creation.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports System.ComponentModel

Namespace Configuration.Bacnet.ViewModel
    <ResourceBlockInfo(GetType(BacnetLightSunblindModuleInput))>
    Public Class BacnetLightAndSunblindModuleInputResourceViewModel
        Inherits BacnetResourceViewModel
        Implements ICovSubscribableObject

#Region " Properties "

        ''' <summary>
        ''' Resolved through GetModelObjectResource, so it works whichever of the two model resource
        ''' kinds this view model wraps.
        ''' </summary>
        Public ReadOnly Property ObjectInstance As Integer
            Get
                Return Me.GetModelObjectResource().GetObjectIdentifier.InstanceId
            End Get
        End Property

        ''' <summary>
        ''' The Contains check returns Nothing instead of failing when COV properties have not been
        ''' registered yet, for example before InitializeViewProperties has run.
        ''' </summary>
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                If Properties.Contains("CovMinSendTime") Then
                    Return Properties("CovMinSendTime")
                End If
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Properties.Contains("CovPeriod") Then
                    Return Properties("CovPeriod")
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' These getters index Properties by the same string that InitializeViewProperties
        ''' registers with NameOf, so renaming a property without keeping that string in step breaks
        ''' the lookup.
        ''' </summary>
        <Category("General")>
        <DisplayName("Object name")>
        <MaxLength(32)>
        Public ReadOnly Property ObjectName As GenericProperty(Of String)
            Get
                Return Properties("ObjectName")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ModuleNumber As GenericProperty(Of Integer)
            Get
                Return Properties("ModuleNumber")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property InputNumber As GenericProperty(Of Integer)
            Get
                Return Properties("InputNumber")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property TypeId As GenericProperty(Of Integer)
            Get
                Return Properties("TypeId")
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property ProgrammerName As GenericProperty(Of String)
            Get
                Return Properties("ProgrammerName")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ModuleIdentifier As GenericProperty(Of Integer)
            Get
                Return Properties("ModuleIdentifier")
            End Get
        End Property

        ''' <summary>
        ''' Fixed type, read by reflection through BacnetObjectTypeProperty for display.
        ''' </summary>
        Public ReadOnly Property ObjectType As ObjectType
            Get
                Return ObjectType.MultiStateInput
            End Get
        End Property

        ''' <summary>
        ''' Stored in seconds with units frozen at the end of InitializeViewProperties, so the user
        ''' cannot switch the unit; 0 to 65535 matches an unsigned 16-bit value.
        ''' </summary>
        <Category("BACnet Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(5)>
        <Range(0, 65535)>
        Public ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovMinSendTime")
            End Get
        End Property
        <Category("BACnet Properties")>
        <DisplayName("COV max send time")>
        <DefaultValue(300)>
        <Range(0, 65535)>
        Public ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
            Get
                Return Properties("CovPeriod")
            End Get
        End Property

        ''' <summary>
        ''' Registered with no model reference and a fixed "N/A" value, so reports show a type
        ''' column without it being saved or shown in the grid.
        ''' </summary>
        <Browsable(False)>
        <SerializableProperty(False)>
        <Reportable(True, "Type")>
        Private ReadOnly Property ReportableType As GenericProperty(Of String)
            Get
                Return Properties("ReportableType")
            End Get
        End Property

        ''' <summary>
        ''' Read-only reflection view of ObjectInstance, not serialized or bound; its enum provider
        ''' offers only the current instance as a choice.
        ''' </summary>
        <DisplayName("Object instance")>
        <ReadOnlyProperty(True)>
        <Category("BACnet Properties")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <BindableProperty(False)>
        Public ReadOnly Property BacnetObjectInstanceProperty As ReflectionMemberProperty(Of Integer)
            Get
                Return Properties("BacnetObjectInstanceProperty")
            End Get
        End Property

        <DisplayName("Object type")>
        <ReadOnlyProperty(True)>
        <Category("BACnet Properties")>
        <XmlVisible(False)>
        <SerializableProperty(False)>
        <BindableProperty(False)>
        Public ReadOnly Property BacnetObjectTypeProperty As ReflectionMemberProperty(Of ObjectType)
            Get
                Return Properties("BacnetObjectTypeProperty")
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(ByVal value As AdvancedConfigurableResource)
            MyBase.New(value)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' The order matters: the base properties come first, then the reflection properties, then
        ''' the model-bound ones. Unit freezing comes last because CovMinSendTime and CovPeriod only
        ''' exist after either branch has added them.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()

            AddProperty(New ReflectionMemberProperty(Of ObjectType)(Me, "BacnetObjectTypeProperty", NameOf(ObjectType)))
            AddProperty(New ReflectionMemberProperty(Of Integer)(Me, "BacnetObjectInstanceProperty", NameOf(ObjectInstance)))

            ' Attaching the provider after AddProperty relies on BacnetObjectInstanceProperty
            ' already being retrievable from Properties.
            BacnetObjectInstanceProperty.AddAttribute(New CustomEnumProviderAttribute(AddressOf GetObjectInstanceValue))

            ' Branch one handles a model resource that is itself the object resource; it has no
            ' module data, so only the name and the COV times are bound.
            If TypeOf Me.ModelResource Is BacnetLightAndSunblindModuleInputObjectResource Then

                Dim objResource As BacnetLightAndSunblindModuleInputObjectResource = DirectCast(Me.ModelResource, BacnetLightAndSunblindModuleInputObjectResource)

                ' ObjectName takes ModelResource.Name as its initial value, and the same category,
                ' display name and length attributes are repeated here on the property instance.
                AddViewModelPropertyWithReference(objResource.ObjectName,
                                                  New GenericProperty(Of String)(Me, NameOf(ObjectName), ModelResource.Name),
                                                  New CategoryAttribute("General"),
                                                  New DisplayNameAttribute("Object name"),
                                                  New MaxLengthAttribute(32))
                AddViewModelPropertyWithReference(objResource.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, NameOf(CovMinSendTime), UnitsManager.GetUnit(EngineeringUnits.Seconds)))
                AddViewModelPropertyWithReference(objResource.CovPeriod, New PropertyWithUnits(Of Integer)(Me, NameOf(CovPeriod), UnitsManager.GetUnit(EngineeringUnits.Seconds)))

            Else

                ' Any other model resource is assumed to be a module input; DirectCast throws
                ' InvalidCastException if it is neither type.
                Dim lightSunblindModuleInputResource As BacnetLightAndSunblindModuleInputResource = DirectCast(Me.ModelResource, BacnetLightAndSunblindModuleInputResource)

                Dim objResource As BacnetLightAndSunblindModuleInputObjectResource = lightSunblindModuleInputResource.GetObjectResource

                AddViewModelPropertyWithReference(objResource.ObjectName,
                                                  New GenericProperty(Of String)(Me, NameOf(ObjectName), ModelResource.Name),
                                                  New CategoryAttribute("General"),
                                                  New DisplayNameAttribute("Object name"),
                                                  New MaxLengthAttribute(32))
                ' Module number, input number, module identifier, type id and programmer name live
                ' on the input resource, while the COV times below come from its object resource.
                AddViewModelPropertyWithReference(lightSunblindModuleInputResource.ModuleNumber, New GenericProperty(Of Integer)(Me, NameOf(ModuleNumber)))
                AddViewModelPropertyWithReference(lightSunblindModuleInputResource.InputNumber, New GenericProperty(Of Integer)(Me, NameOf(InputNumber)))
                AddViewModelPropertyWithReference(lightSunblindModuleInputResource.ModuleIdentifier, New GenericProperty(Of Integer)(Me, NameOf(ModuleIdentifier)))
                AddViewModelPropertyWithReference(lightSunblindModuleInputResource.TypeId, New GenericProperty(Of Integer)(Me, NameOf(TypeId)))
                AddViewModelPropertyWithReference(lightSunblindModuleInputResource.ProgrammerName, New GenericProperty(Of String)(Me, NameOf(ProgrammerName)))
                AddViewModelPropertyWithReference(objResource.CovMinSendTime, New PropertyWithUnits(Of Integer)(Me, NameOf(CovMinSendTime), UnitsManager.GetUnit(EngineeringUnits.Seconds)))
                AddViewModelPropertyWithReference(objResource.CovPeriod, New PropertyWithUnits(Of Integer)(Me, NameOf(CovPeriod), UnitsManager.GetUnit(EngineeringUnits.Seconds)))

            End If

            ' A Nothing reference leaves this property unbound to any model property.
            AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, NameOf(ReportableType), "N/A"))

            CovMinSendTime.FreezeUnits = True
            CovPeriod.FreezeUnits = True

        End Sub

        ''' <summary>
        ''' Takes the first relation whose target is this resource and whose source is a module
        ''' resource; it returns an empty string when there is none. The relation query runs twice,
        ''' once to test and once to read.
        ''' </summary>
        Public Function GetModuleNameToDisplay() As String
            If ModelResource.GetRelationsAsTarget(GetType(BacnetLightAndSunblindModuleResource)).Count > 0 Then
                Return ModelResource.GetRelationsAsTarget(GetType(BacnetLightAndSunblindModuleResource)).Item(0).FromResource.Name
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Converts the module's zero-based Index to a one-based number, for example Index 2 gives
        ''' 3. With no module relation, nothing is returned, so the Integer default 0 results.
        ''' </summary>
        Private Function GetModuleNumber() As Integer
            If ModelResource.GetRelationsAsTarget(GetType(BacnetLightAndSunblindModuleResource)).Count > 0 Then
                Return ModelResource.GetRelationsAsTarget(GetType(BacnetLightAndSunblindModuleResource)).Item(0).FromResource.Index + 1
            End If
        End Function

        ''' <summary>
        ''' Passes the module's input-specific property definitions to the shared helper, which
        ''' looks them up by name on this view model.
        ''' </summary>
        Public Sub ConfigureProperties(moduleInfo As ModuleInputInfo)
            Call BacnetLightAndSunblindResourceHelper.ConfigureProperties(Me, moduleInfo.ModuleInputProperties)
        End Sub

        ''' <summary>
        ''' Uses the model resource directly when it is an object resource; otherwise it asks the
        ''' module input resource for its object resource.
        ''' </summary>
        Private Function GetModelObjectResource() As BacnetObjectResource
            Dim currentObjectResource As BacnetObjectResource = TryCast(Me.ModelResource, BacnetObjectResource)
            If currentObjectResource Is Nothing Then
                currentObjectResource = DirectCast(ModelResource, BacnetLightAndSunblindModuleInputResource).GetObjectResource
            End If
            Return currentObjectResource
        End Function
        ''' <summary>
        ''' Builds a one-entry list each call, for example instance 42 gives the member (42, "42"),
        ''' so the grid can only show the current value.
        ''' </summary>
        Private Function GetObjectInstanceValue() As List(Of PropertyEnumMember)
            Return New List(Of PropertyEnumMember) From {
                New PropertyEnumMember(ObjectInstance, ObjectInstance.ToString())
            }
        End Function

#End Region

    End Class
End Namespace
