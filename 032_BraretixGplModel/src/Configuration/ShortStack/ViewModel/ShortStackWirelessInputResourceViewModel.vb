' Builds the editable property view of a short-stack wireless input from the device's input
' description. Each visible property of a supported type becomes a typed view property bound to
' the model property its query resolves to, while the one named "Default" is placed under
' DefaultValue. InitializeViewProperties drives this, then moves Offset, DefaultValue and Range to
' sit right after the object name and adds the LonWorks properties. Enumeration choices are stored
' per view property name and served through OnQueryEnumMembers. When the model swaps its input
' description for another object, the whole view is rebuilt.
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon.ComplexType
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared

Imports System.Reflection

Namespace Configuration.ShortStack.ViewModel
    <Configuration.ResourceBlockInfo(GetType(ShortStackWirelessModule))>
    Public Class ShortStackWirelessInputResourceViewModel
        Inherits ShortStackCommonResourceUserViewModel

        <System.ComponentModel.Category("General")>
        <System.ComponentModel.DisplayName("Common network name")>
        <System.ComponentModel.ReadOnly(True)>
        <Properties.BindablePropertyAttribute(False)>
        Public Overrides ReadOnly Property CommonNetworkName As Properties.GenericProperty(Of String)
            Get
                Return CType(Properties("CommonNetworkName"), Properties.GenericProperty(Of String))
            End Get
        End Property

        Public Overrides ReadOnly Property CommonResource As ShortStackResource
            Get
                Return CType(CType(Me.ModelResource, ShortStackWirelessInputResource).GetCommonResource(), ShortStackResource)
            End Get
        End Property

        Protected ReadOnly Property Enums As Dictionary(Of String, Dictionary(Of Double, String))
            Get
                ' Created on first access. OnQueryEnumMembers goes through this property first.
                If m_Enums Is Nothing Then m_Enums = New Dictionary(Of String, Dictionary(Of Double, String))
                Return m_Enums
            End Get
        End Property

        <System.ComponentModel.Category("Default Value")>
        <System.ComponentModel.DisplayName("Value")>
        <Properties.ReportableAttribute(True, 40, "Default Value")>
        Public ReadOnly Property DefaultValue As Properties.ObjectProperty
            Get
                Return Me.Properties("DefaultValue")
            End Get
        End Property


        ''' <summary>
        ''' The choices come from OnQueryEnumMembers, which returns an empty list unless Enums holds
        ''' an entry under this property's name.
        ''' </summary>
        <System.ComponentModel.Category("Configuration")>
        <System.ComponentModel.DisplayName("Options")>
        <Properties.CustomEnumProvider("OnQueryEnumMembers")>
        <Properties.ValueRepresentationAttribute(Braretix.Shared.Properties.ValueRepresentation.String)>
        <System.ComponentModel.DefaultValue(95)>
        Public ReadOnly Property Options As Properties.ObjectProperty
            Get
                Return Me.Properties("Options")
            End Get
        End Property

        <System.ComponentModel.Category("LonWorks Properties")>
        <System.ComponentModel.DisplayName("COV increment")>
        <System.ComponentModel.DefaultValue(1)>
        Public ReadOnly Property CovIncrement As Properties.ObjectProperty
            Get
                Return Me.Properties("CovIncrement")
            End Get
        End Property

        <System.ComponentModel.Category("Configuration")>
        <System.ComponentModel.DisplayName("Offset")>
        <System.ComponentModel.DefaultValue(1)>
        Public ReadOnly Property Offset As Properties.ObjectProperty
            Get
                Return Me.Properties("Offset")
            End Get
        End Property

        <System.ComponentModel.Category("Configuration")>
        <System.ComponentModel.DisplayName("Min range")>
        <System.ComponentModel.DefaultValue(1)>
        Public ReadOnly Property MinRange As Properties.ObjectProperty
            Get
                Return Me.Properties("MinRange")
            End Get
        End Property

        <System.ComponentModel.Category("Configuration")>
        <System.ComponentModel.DisplayName("Max range")>
        <System.ComponentModel.DefaultValue(1)>
        Public ReadOnly Property MaxRange As Properties.ObjectProperty
            Get
                Return Me.Properties("MaxRange")
            End Get
        End Property

        <System.ComponentModel.Category("Configuration")>
        <System.ComponentModel.DisplayName("Range")>
        <System.ComponentModel.DefaultValue(1)>
        Public ReadOnly Property Range As Properties.ObjectProperty
            Get
                Return Me.Properties("Range")
            End Get
        End Property

        ''' <summary>
        ''' Maps a view property name, as returned by GetReflationPropertyName, to that property's
        ''' table of numeric values and display labels.
        ''' </summary>
        Private m_Enums As Dictionary(Of String, Dictionary(Of Double, String))
        Private m_SelectedEnumeration As CustomEnumerations.Enumeration
        ''' <summary>
        ''' Holds the input description the view was last built from. OnModelResourcePropertyChanged
        ''' compares it by reference to detect a replacement.
        ''' </summary>
        Private m_WirelessSensorInputInfo As EnOceanDeviceInputInfo

        Public Sub New(owner As ShortStackWirelessInputResource)
            MyBase.New(owner)
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            Dim wirelessSensorModule = CType(Me.ModelObject, ShortStackWirelessInputResource)
            ' The description is cached before the properties are built, so a later change
            ' notification can tell whether the model now points to a different object.
            Me.m_WirelessSensorInputInfo = wirelessSensorModule.InputResourceInfo
            Dim defaultProperty As EnOceanDeviceInputPropertyInfo = Me.AddConfigurationProperties()

            ' The Default entry returned by AddConfigurationProperties is added only here, under
            ' the fixed name "DefaultValue", and only when that property is not already present.
            If defaultProperty IsNot Nothing AndAlso DefaultValue Is Nothing Then
                Me.AddViewModelProperty(CType([Shared].Tools.ObjectTools.GetObjectFromQuery(Me.ModelObject, defaultProperty.BoundProperty), ResourceProperty), defaultProperty, "DefaultValue")
            End If

            ' CommonNetworkName is created only when the common resource is a network-variable
            ' status resource, because its value comes from that resource's NetworkName.
            If TypeOf Me.CommonResource Is ShortStackNetworkVariableStatusResource Then
                AddViewModelPropertyWithReference(CType(CType(Me.CommonResource, ShortStackNetworkVariableStatusResource).NetworkName, [Shared].Properties.ObjectProperty), New [Shared].Properties.GenericProperty(Of String)(Me, "CommonNetworkName", Me.GetNetworkObjectName))
            End If

            ' Each property that exists is moved one slot further along. For example, if
            ' ObjectName is at 3 and there is no DefaultValue, Offset goes to 4 and Range to 5.
            Dim index = MyBase.IndexOfProperty(ObjectName)

            If Offset IsNot Nothing Then
                index += 1 : MyBase.MovePropertyToIndex(Offset, index)
            End If

            If DefaultValue IsNot Nothing Then
                index += 1 : MyBase.MovePropertyToIndex(DefaultValue, index)
            End If

            If Range IsNot Nothing Then
                index += 1 : MyBase.MovePropertyToIndex(Range, index)
            End If

            Me.AddLonWorksProperties()
            ' The project's measurement system is applied last, after every property above has
            ' been added.
            ChangeMeasurementSystem(ViewModelManager.Project.MeasurementSystem)
        End Sub

        ''' <summary>
        ''' Creates a view property whose type follows the device property type and registers it
        ''' against the model property. Booleans become Boolean, enums become Integer with their
        ''' choices stored, numerics become Single with units, and text becomes String with units.
        ''' Any other type adds nothing.
        ''' </summary>
        Protected Sub AddViewModelProperty(prop As ResourceProperty, info As EnOceanDeviceInputPropertyInfo, proppertyNameWithoutCase As String, ParamArray attributes As System.Attribute())
            Dim propertyToAdd As [Shared].Properties.ObjectProperty = Nothing
            Dim originalProperty As ResourceProperty = prop
            ' The given name is mapped to the casing of a matching public property of this class,
            ' so attribute-decorated properties such as DefaultValue are reused by name.
            Dim modelPropertyName = GetReflationPropertyName(proppertyNameWithoutCase)

            Select Case info.Type
                Case EnOceanDeviceInputPropertyType.Boolean
                    propertyToAdd = New [Shared].Properties.GenericProperty(Of Boolean)(Me, modelPropertyName)

                Case EnOceanDeviceInputPropertyType.Enum
                    propertyToAdd = New [Shared].Properties.GenericProperty(Of Integer)(Me, modelPropertyName)

                    ' An enum with no listed values gets no enum provider and stays a plain
                    ' integer.
                    If (info.EnumerationValues.Count > 0) Then
                        Enums(modelPropertyName) = info.EnumerationValues
                        propertyToAdd.AddAttribute(New Properties.CustomEnumProviderAttribute("OnQueryEnumMembers", False, True))
                    End If

                Case EnOceanDeviceInputPropertyType.Numeric
                    ' A numeric property keeps the unit id of the model property when that
                    ' property carries units. Otherwise it is created without a unit.
                    If TypeOf originalProperty Is Network.Data.IPropertyWithUnits AndAlso CType(originalProperty, Network.Data.IPropertyWithUnits).Units IsNot Nothing Then
                        propertyToAdd = New Network.Data.PropertyWithUnits(Of Single)(Me, modelPropertyName, CType(originalProperty, Network.Data.IPropertyWithUnits).Units.Id)
                    Else
                        propertyToAdd = New Network.Data.PropertyWithUnits(Of Single)(Me, modelPropertyName)
                    End If

                    ' A range is attached only for a bounded interval. For example, min 0 and max
                    ' 100 qualifies, while a minimum of Double.MinValue, or a max not above the
                    ' min, leaves the property unlimited.
                    If (info.MaximumValue > info.MinimumValue AndAlso info.MinimumValue > Double.MinValue AndAlso info.MaximumValue < Double.MaxValue) Then
                        propertyToAdd.AddAttribute(Me.GetRange(info))
                    End If

                Case EnOceanDeviceInputPropertyType.Text
                    propertyToAdd = New Network.Data.PropertyWithUnits(Of String)(Me, modelPropertyName)

            End Select

            If propertyToAdd IsNot Nothing Then
                Me.AddViewModelPropertyWithReference(originalProperty, propertyToAdd, attributes)

                If TypeOf propertyToAdd Is Network.Data.IPropertyWithUnits Then
                    ' Units are frozen only after the property is registered, and only on property
                    ' types that carry units.
                    CType(propertyToAdd, Network.Data.IPropertyWithUnits).FreezeUnits = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Converts the device's min and max from the engineering unit named by UnitId into the
        ''' base unit of that unit's group: the SI base for a metric project, otherwise the US base.
        ''' </summary>
        Private Function GetRange(ByVal propertyInfo As EnOceanDeviceInputPropertyInfo) As Properties.RangeAttribute
            Dim engineeringUnit As Units.Unit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), propertyInfo.UnitId))
            Dim siUnit As Units.Unit

            'Get the range
            If ViewModelManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
                siUnit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), propertyInfo.UnitId)).Group.BaseSiUnit
            Else
                siUnit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), propertyInfo.UnitId)).Group.BaseUsUnit
            End If

            Return New Properties.RangeAttribute(UnitsManager.ConvertValue(propertyInfo.MinimumValue, engineeringUnit, siUnit), UnitsManager.ConvertValue(propertyInfo.MaximumValue, engineeringUnit, siUnit))
        End Function

        Protected Function AddConfigurationProperties() As EnOceanDeviceInputPropertyInfo
            Dim isDefaultPropertyName As Boolean = True
            Dim wirelessSensorModule = CType(Me.ModelResource, ShortStackWirelessInputResource)

            ' A resource without an input description produces no configuration properties and no
            ' default.
            If wirelessSensorModule.InputResourceInfo Is Nothing Then Return Nothing
            Dim defaultProperty As EnOceanDeviceInputPropertyInfo = Nothing

            For Each propertyInfo As EnOceanDeviceInputPropertyInfo In wirelessSensorModule.InputResourceInfo.DeviceProperties
                ' Hidden properties and types that IsSupportedProperty rejects are skipped before
                ' their bound query is resolved.
                If propertyInfo.IsVisibleToUser AndAlso Me.IsSupportedProperty(propertyInfo) Then
                    Dim realProperty As [Shared].Properties.ObjectProperty = Nothing

                    Try
                        ' A query that fails to resolve is swallowed, so that device property is
                        ' simply left out rather than stopping the rest of the loop.
                        realProperty = CType([Shared].Tools.ObjectTools.GetObjectFromQuery(wirelessSensorModule, propertyInfo.BoundProperty), [Shared].Properties.ObjectProperty)
                    Catch ex As Exception
                        'do not throw and do not add
                    End Try

                    If realProperty IsNot Nothing Then
                        ' isDefaultPropertyName stays True, so this branch is taken exactly when
                        ' the name equals "Default" in any casing. That entry is returned to the
                        ' caller instead of being added under Configuration.
                        If isDefaultPropertyName = String.Equals(propertyInfo.Name, "Default", StringComparison.InvariantCultureIgnoreCase) Then
                            defaultProperty = propertyInfo
                        Else
                            Me.AddViewModelProperty(CType(realProperty, ResourceProperty), propertyInfo, propertyInfo.Name, New System.ComponentModel.CategoryAttribute("Configuration"))
                        End If
                    End If
                End If
            Next

            Return defaultProperty
        End Function

        Private Function IsSupportedProperty(ByVal info As EnOceanDeviceInputPropertyInfo) As Boolean
            Select Case info.Type
                Case EnOceanDeviceInputPropertyType.Boolean,
                     EnOceanDeviceInputPropertyType.Text,
                     EnOceanDeviceInputPropertyType.Enum,
                     EnOceanDeviceInputPropertyType.Numeric
                    Return True

                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Called by name through CustomEnumProvider attributes. It turns the stored value-to-label
        ''' table for the property's name into one enum member per entry, or returns an empty list
        ''' when nothing is stored.
        ''' </summary>
        Public Function OnQueryEnumMembers(prop As Properties.ObjectProperty) As List(Of Properties.PropertyEnumMember)
            Dim enumMembers As New List(Of Properties.PropertyEnumMember)
            Dim enumerationValue As Dictionary(Of Double, String)

            ' Reading Enums first ensures the dictionary exists before m_Enums is indexed directly
            ' on the next line.
            If Me.Enums.ContainsKey(prop.Name) Then
                enumerationValue = Me.m_Enums(prop.Name)

                For Each key As Double In enumerationValue.Keys
                    enumMembers.Add(New Properties.PropertyEnumMember(key, enumerationValue(key)))
                Next
            End If

            Return enumMembers
        End Function

        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            MyBase.OnModelResourcePropertyChanged(sender, e)

            ' A rebuild happens only when a description was cached and the model now holds a
            ' different object. Repeated notifications for the same object, or ones arriving
            ' before any description was cached, leave the view as it is.
            If e.PropertyName = "InputResourceInfo" AndAlso _
               Me.m_WirelessSensorInputInfo IsNot Nothing AndAlso Me.m_WirelessSensorInputInfo IsNot CType(Me.ModelResource, ShortStackWirelessInputResource).InputResourceInfo Then
                Me.m_WirelessSensorInputInfo = CType(Me.ModelResource, ShortStackWirelessInputResource).InputResourceInfo
                ReinitializeViewProperties()
            End If
        End Sub

        ''' <summary>
        ''' Removes spaces, then returns the exact casing of the first public instance property that
        ''' matches case-insensitively. For example, "cov increment" becomes "covincrement" and then
        ''' "CovIncrement". With no match, the space-free input is returned.
        ''' </summary>
        Protected Function GetReflationPropertyName(ByVal defaultName As String) As String
            Dim lowerPropertyName As String = defaultName.Replace(" ", "")
            Dim propertiesInfo As PropertyInfo() = Me.GetType.GetProperties(BindingFlags.Instance Or BindingFlags.GetProperty Or BindingFlags.Public)

            For i As Integer = 0 To propertiesInfo.Length - 1
                Dim currentPropertyName As String = propertiesInfo(i).Name

                If String.Equals(lowerPropertyName, currentPropertyName, StringComparison.InvariantCultureIgnoreCase) Then
                    lowerPropertyName = currentPropertyName
                    Exit For
                End If
            Next

            Return lowerPropertyName
        End Function

        ''' <summary>
        ''' The cast expects the common resource to be a network-variable status resource, the same
        ''' condition under which InitializeViewProperties adds CommonNetworkName.
        ''' </summary>
        Public Overrides Function GetNetworkObjectName() As String
            Return CType(Me.CommonResource, ShortStackNetworkVariableStatusResource).NetworkName.Value
        End Function
    End Class
End Namespace
