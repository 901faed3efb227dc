' Provides the base view model shared by wireless BACnet input resources. It adds COV timing
' properties in seconds with frozen units, and turns the device description's visible
' configuration entries into typed view properties bound to model properties. While doing this it
' records any enumeration values in Enums for OnQueryEnumMembers. AddConfigurationProperties holds
' back the "Default" entry and returns it, so derived classes can choose how DefaultValue is built
' after the other properties exist. A change of the model's InputResourceInfo to a different
' instance triggers a full reinitialization of the view properties.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration.Bacnet.ViewModel

<ResourceBlockInfo(GetType(Shapes.Blocks.Bacnet.BacnetWirelessModule))>
Public MustInherit Class BacnetWirelessInputResourceViewModel
    Inherits BacnetObjectResourceViewModel
    Implements ICovSubscribableObject

#Region "Properties"

    ''' <summary>
    ''' Created lazily on first use; the keys are property names as produced by
    ''' GetReflationPropertyName, and the values map an enum value to its display text.
    ''' </summary>
    Protected ReadOnly Property Enums As Dictionary(Of String, Dictionary(Of Double, String))
        Get
            If m_Enums Is Nothing Then
                m_Enums = New Dictionary(Of String, Dictionary(Of Double, String))
            End If
            Return m_Enums
        End Get
    End Property
    Private m_Enums As Dictionary(Of String, Dictionary(Of Double, String))
    Private m_SelectedEnumeration As CustomEnumerations.Enumeration

    ''' <summary>
    ''' Captured in the constructor and compared by reference in OnModelResourcePropertyChanged to
    ''' detect a replaced input description.
    ''' </summary>
    Private m_WirelessSensorInputInfo As EnOceanDeviceInputInfo

    ''' <summary>
    ''' The explicit interface members test Contains first and return Nothing when the property was
    ''' never added.
    ''' </summary>
    Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
        Get
            If Properties.Contains("CovMinSendTime") Then
                Return Properties("CovMinSendTime")
            Else
                Return Nothing
            End If
        End Get
    End Property

    Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
        Get
            If Properties.Contains("CovPeriod") Then
                Return Properties("CovPeriod")
            Else
                Return Nothing
            End If
        End Get
    End Property

    <Category("BACnet Properties")>
    <DisplayName("COV min send time")>
    <Range(0, UInt16.MaxValue)>
    <DefaultValue(0)>
    Public ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
        Get
            Return DirectCast(Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
        End Get
    End Property

    <Category("BACnet Properties")>
    <DisplayName("COV max send time")>
    <Range(0, UInt16.MaxValue)>
    <DefaultValue(300)>
    Public ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
        Get
            Return DirectCast(Properties("CovPeriod"), PropertyWithUnits(Of Integer))
        End Get
    End Property

    <Category("Configuration")>
    <DisplayName("Default value")>
    Public ReadOnly Property DefaultValue As ObjectProperty
        Get
            Return Properties("DefaultValue")
        End Get
    End Property

#End Region

#Region "Operations"

    Public Sub New(owner As BacnetWirelessInputResource)
        MyBase.New(owner)
        m_WirelessSensorInputInfo = owner.InputResourceInfo
    End Sub

    Protected Overrides Sub InitializeViewProperties()
        MyBase.InitializeViewProperties()

        AddViewModelPropertyWithReference(DirectCast(ModelResource, BacnetWirelessInputResource).CovMinSendTime,
                                                 New PropertyWithUnits(Of Integer)(Me, NameOf(CovMinSendTime), Units.UnitsManager.GetUnit(Units.EngineeringUnits.Seconds)))

        AddViewModelPropertyWithReference(DirectCast(ModelResource, BacnetWirelessInputResource).CovPeriod,
                                          New PropertyWithUnits(Of Integer)(Me, NameOf(CovPeriod), Units.UnitsManager.GetUnit(Units.EngineeringUnits.Seconds)))

        ' Units are frozen right after creation; ChangeMeasurementSystem thaws them only for the
        ' duration of a conversion.
        CovPeriod.FreezeUnits = True
        CovMinSendTime.FreezeUnits = True

        ' Converts the properties added so far to the project's current measurement system.
        ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)
    End Sub


    Protected Overrides Sub ChangeMeasurementSystem(ByVal newMeasure As MeasurementSystem)

        ' Only properties whose unit group has different SI and US base units are converted. For
        ' example, a group whose two base units are the same is skipped, so its units stay as
        ' created.
        For Each prop As ObjectProperty In Properties
            Dim propwithunity As IPropertyWithUnits = TryCast(prop, IPropertyWithUnits)
            If propwithunity IsNot Nothing AndAlso propwithunity.Units IsNot Nothing AndAlso propwithunity.Units.Group.BaseSiUnit <> propwithunity.Units.Group.BaseUsUnit Then
                ' Conversion needs unfrozen units, and they are frozen again straight afterwards
                ' so that later edits keep the converted unit.
                propwithunity.FreezeUnits = False
                propwithunity.ChangeMeasurementSystem(newMeasure)
                propwithunity.FreezeUnits = True
            End If
        Next
        MyBase.ChangeMeasurementSystem(newMeasure)
    End Sub



    ''' <summary>
    ''' Creates a typed view property from the device description entry's Type and binds it to the
    ''' given model property. Types not handled below create nothing and add nothing.
    ''' </summary>
    Protected Sub AddViewModelProperty(prop As ResourceProperty, info As EnOceanDeviceInputPropertyInfo, proppertyNameWithoutCase As String, ParamArray attributes As Attribute())
        Dim member As ObjectProperty = Nothing
        Dim reflectionPropertyName As String

        Dim propModel As ResourceProperty = prop

        'get the right case in relfectionPropertyName
        reflectionPropertyName = GetReflationPropertyName(proppertyNameWithoutCase)

        Select Case info.Type
            Case EnOceanDeviceInputPropertyType.Boolean
                member = New GenericProperty(Of Boolean)(Me, reflectionPropertyName)

            ' Enumeration values are registered under the case-corrected name, so
            ' OnQueryEnumMembers can find them; an empty value set gets no enum provider.
            Case EnOceanDeviceInputPropertyType.Enum
                member = New GenericProperty(Of Integer)(Me, reflectionPropertyName)
                If info.EnumerationValues.Count > 0 Then
                    Enums(reflectionPropertyName) = info.EnumerationValues
                    member.AddAttribute(New CustomEnumProviderAttribute(NameOf(OnQueryEnumMembers), False, True))
                End If

            Case EnOceanDeviceInputPropertyType.StateTextEnum
                ' Besides its own integer property, a state-text entry also creates DefaultValue
                ' as an integer bound to the model's Default. Because of this, derived classes
                ' check for an existing DefaultValue before creating one.
                AddViewModelPropertyWithReference(DirectCast(ModelResource, BacnetWirelessInputResource).Default,
                                                     New GenericProperty(Of Integer)(Me, "DefaultValue"),
                                                     New CategoryAttribute("Configuration"))

                member = New GenericProperty(Of Integer)(Me, reflectionPropertyName)

            Case EnOceanDeviceInputPropertyType.Numeric
                ' Here we try to get the units from the resource property to apply to the view model property prop.
                If TypeOf propModel Is IPropertyWithUnits AndAlso DirectCast(propModel, IPropertyWithUnits).Units IsNot Nothing Then
                    member = New PropertyWithUnits(Of Single)(Me, reflectionPropertyName, DirectCast(propModel, IPropertyWithUnits).Units.Id)
                Else
                    member = New PropertyWithUnits(Of Single)(Me, reflectionPropertyName)
                End If

                ' A range is added only when max exceeds min and neither bound sits at a Double
                ' extreme, so Double.MinValue or Double.MaxValue in the description leaves the
                ' value unbounded.
                If info.MaximumValue > info.MinimumValue AndAlso info.MinimumValue > Double.MinValue AndAlso info.MaximumValue < Double.MaxValue Then
                    member.AddAttribute(GetRange(info))
                End If

            Case EnOceanDeviceInputPropertyType.Text
                member = New PropertyWithUnits(Of String)(Me, reflectionPropertyName)

        End Select

        If member IsNot Nothing Then
            AddViewModelPropertyWithReference(prop, member, attributes)
            ' Frozen after adding, like the COV properties, so only ChangeMeasurementSystem alters
            ' the unit.
            If TypeOf member Is IPropertyWithUnits Then
                DirectCast(member, IPropertyWithUnits).FreezeUnits = True
            End If
        End If
    End Sub

    Private Function GetRange(propertyInfo As EnOceanDeviceInputPropertyInfo) As RangeAttribute

        ' Both bounds are converted from the description's unit into the base SI unit of the same
        ' group for a metric project, or the base US unit otherwise.
        Dim tmp As Units.Unit = Units.UnitsManager.GetUnit([Enum].Parse(GetType(Units.EngineeringUnits), propertyInfo.UnitId))

        Dim unitToChange As Units.Unit = If(ViewModelManager.Project.MeasurementSystem = MeasurementSystem.Metric,
                                            Units.UnitsManager.GetUnit([Enum].Parse(GetType(Units.EngineeringUnits), propertyInfo.UnitId)).Group.BaseSiUnit,
                                            Units.UnitsManager.GetUnit([Enum].Parse(GetType(Units.EngineeringUnits), propertyInfo.UnitId)).Group.BaseUsUnit)

        Return New RangeAttribute(Units.UnitsManager.ConvertValue(propertyInfo.MinimumValue, tmp, unitToChange),
                                  Units.UnitsManager.ConvertValue(propertyInfo.MaximumValue, tmp, unitToChange))

    End Function

    Protected Function AddConfigurationProperties() As EnOceanDeviceInputPropertyInfo
        ' Always True, so the test below reduces to whether the entry's name equals "Default",
        ' ignoring case.
        Dim lookForDefault As Boolean = True

        Dim model = DirectCast(ModelResource, BacnetWirelessInputResource)

        ' Without an input description, no configuration properties are added and the caller gets
        ' Nothing.
        If model.InputResourceInfo Is Nothing Then
            Return Nothing
        End If

        Dim defaultInfo As EnOceanDeviceInputPropertyInfo = Nothing
        For Each info As EnOceanDeviceInputPropertyInfo In model.InputResourceInfo.DeviceProperties
            If Not info.IsVisibleToUser Then
                Continue For
            End If

            ' Entries whose bound-property query finds nothing on the model are skipped.
            Dim prop As ObjectProperty = ObjectTools.GetObjectFromQuery(model, info.BoundProperty)
            If prop Is Nothing Then
                Continue For
            End If

            ' If we need the Default value, don't add it the regular way, as we will need to choose the correct GenericProperty type depending on the model type later.
            If lookForDefault = String.Equals(info.Name, "Default", StringComparison.InvariantCultureIgnoreCase) Then
                ' If several entries are named "Default", the last visible and bound one is the
                ' one returned.
                defaultInfo = info
            Else
                AddViewModelProperty(prop, info, info.Name, New CategoryAttribute("Configuration"))
            End If
        Next

        ' Returns Nothing when no usable "Default" entry was found.
        Return defaultInfo
    End Function

    ''' <summary>
    ''' Callback called to get the possible enumeration of a given property
    ''' </summary>
    Public Function OnQueryEnumMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
        Dim members As New List(Of PropertyEnumMember)
        ' Names without registered values yield an empty list rather than an error; otherwise
        ' members follow the dictionary's key order.
        If Enums.ContainsKey(prop.Name) Then
            Dim dic As Dictionary(Of Double, String) = Enums(prop.Name)
            For Each key As Double In dic.Keys
                members.Add(New PropertyEnumMember(key, dic(key)))
            Next
        End If
        Return members
    End Function

    Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        MyBase.OnModelResourcePropertyChanged(sender, e)
        If e.PropertyName = NameOf(BacnetWirelessInputResource.InputResourceInfo) Then
            ' Reinitialization needs an info object captured earlier that differs by reference
            ' from the model's current one; the field is updated first so the rebuild sees the new
            ' description.
            If m_WirelessSensorInputInfo IsNot Nothing _
                AndAlso m_WirelessSensorInputInfo IsNot DirectCast(ModelResource, BacnetWirelessInputResource).InputResourceInfo Then
                m_WirelessSensorInputInfo = DirectCast(ModelResource, BacnetWirelessInputResource).InputResourceInfo
                ' Reinitialize the view-model.
                ReinitializeViewProperties()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Strips spaces and then matches, ignoring case, against the runtime type's public instance
    ''' properties. For example, "default value" becomes "defaultvalue" and then "DefaultValue".
    ''' Without a match, the space-stripped name is returned unchanged.
    ''' </summary>
    Protected Function GetReflationPropertyName(defaultName As String) As String
        Dim reflectionPropertyName As String = defaultName.Replace(" ", "")

        'get the right case in relfectionPropertyName
        For Each prop As System.Reflection.PropertyInfo In Me.[GetType]().GetProperties(System.Reflection.BindingFlags.[Public] Or System.Reflection.BindingFlags.[Instance] Or System.Reflection.BindingFlags.GetProperty)
            If [String].Equals(reflectionPropertyName, prop.Name, StringComparison.InvariantCultureIgnoreCase) Then
                reflectionPropertyName = prop.Name
                Exit For
            End If
        Next

        Return reflectionPropertyName
    End Function

#End Region


End Class
End Namespace
