Imports System.Globalization
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml

Namespace Configuration.Bacnet

    ' The purpose of this class is to store the wireless sensor information and to provide helper functions to 
    ' the resource class.
    Public NotInheritable Class BacnetWirelessSensorManager

#Region "Static Members"

        ' Contains a list of all the defined wireless sensors.
        ' This list is initialized when this class is loaded in memory.
        Private Shared ReadOnly _WirelessSensorInfo As New BacnetWirelessSensorGroupInfo
        Private Shared ReadOnly _WirelessSensorEnumerations As New List(Of Enumeration)

        ' Contains the file version.
        Private Shared _FileVersion As Version


        ' Note: the constructor is defined after the static field initialisation.
#End Region

#Region "Properties"

        ''' <summary>
        ''' Contains all the wireless sensors information (a list of all sensors).
        ''' </summary>                    
        Public Shared ReadOnly Property WirelessSensorInfo() As BacnetWirelessSensorGroupInfo
            Get
                Return _WirelessSensorInfo
            End Get
        End Property

        ''' <summary>
        ''' Gets the file version, or version 0.0.0 if a file version has not been specified.
        ''' </summary>                    
        Public Shared ReadOnly Property FileVersion() As Version
            Get
                Return _FileVersion
            End Get
        End Property

#End Region

#Region "Static Constructor"

        ''' <summary>
        ''' Shared field initialisers run before this body, wherever they appear in the file, so
        ''' both lists exist when the file is read. The load runs once, on first use of any shared
        ''' member. A failure is logged and leaves the lists partly or wholly empty.
        ''' </summary>
        Shared Sub New()
            ReadWirelessSensorsDefinition(GeneralSettings.WirelessSensorsFilePath)
        End Sub

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Hides the default constructor since this class is not meant to be instantiated.
        ''' </summary>                    
        Private Sub New()

        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Reads the Wireless sensors and keys definition file and load all the nodes and properties into
        ''' the manager.
        ''' </summary>                    
        ''' <param name="filePath">Path of the definition file</param>                
        Private Shared Sub ReadWirelessSensorsDefinition(ByVal filePath As String)

            Try                 ' This operation is not critical, do not fail loading the device in case of problem
                Dim xmlDocument As New XmlDocument()
                xmlDocument.Load(filePath)

                ' A missing fileVersion attribute gives 0.0.0. A malformed one makes the Version
                ' constructor throw, and then no group, sensor or enumeration is loaded.
                _FileVersion = New Version(XmlTools.GetAttributeValue("fileVersion", xmlDocument.SelectSingleNode("WirelessSensors"), "0.0.0"))

                ' Groups are read before sensors. If a constructor throws midway, the items
                ' already added stay and the rest of the file is skipped.
                For Each groupNode As XmlNode In xmlDocument.SelectNodes("/WirelessSensors/WirelessSensorGroup")
                    Dim group As BacnetWirelessSensorGroupInfo = New BacnetWirelessSensorGroupInfo(Nothing, groupNode)
                    _WirelessSensorInfo.Groups.Add(group)
                Next
                ' Sensors placed directly under the root element go into the root group's own
                ' sensor list, next to the groups read above.
                For Each sensorNode As XmlNode In xmlDocument.SelectNodes("/WirelessSensors/WirelessSensor")
                    Dim sensor As BacnetWirelessSensorInfo = New BacnetWirelessSensorInfo(Nothing, sensorNode)
                    _WirelessSensorInfo.Sensors.Add(sensor)
                Next

                Dim enumerationNodes As XmlNodeList = xmlDocument.SelectNodes("/WirelessSensors/Enumerations/Enumeration")
                For Each enumerationNode As XmlNode In enumerationNodes
                    Dim enumeration As Enumeration = New Enumeration(enumerationNode, True)
                    _WirelessSensorEnumerations.Add(enumeration)
                Next

            Catch ex As Exception
                ErrorManager.LogError(ex)
            End Try
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Returns the sensor info that has a specific name (case sensitive).
        ''' </summary>                   
        ''' <returns>BacnetWirelessSensorsInfo</returns>                   
        Public Shared Function GetWirelessSensor(ByVal equipmentProfile As String) As BacnetWirelessSensorInfo
            ' Only what the shared constructor loaded is searched.
            Return _WirelessSensorInfo.GetWirelessSensor(equipmentProfile)
        End Function

        ''' <summary>
        ''' Returns the sensor info that has a specific Equipment Profile value.
        ''' </summary>                   
        ''' <returns>BacnetWirelessSensorsInfo</returns>                   
        Public Shared Function GetWirelessSensor(ByVal equipmentProfileValue As Integer) As BacnetWirelessSensorInfo
            Return _WirelessSensorInfo.GetWirelessSensor(equipmentProfileValue)
        End Function

        ''' <summary>
        ''' Configure the resource properties for the wireless sensor.
        ''' </summary>                   
        ''' <param name="resource">Resource to configure</param>                   
        ''' <param name="wirelessProperties">List of wireless properties</param>                   
        ''' <param name="isNewResource">True if new resource, False otherwise</param>                   
        Public Shared Sub ConfigureResourceProperties(ByVal resource As BacnetResource, ByVal wirelessProperties As List(Of BacnetWirelessSensorPropertyInfo), ByVal isNewResource As Boolean)
            ' Each property has its own Try, so a property that cannot be resolved or converted is
            ' logged and the remaining ones are still configured.
            For Each wirelessProperty As BacnetWirelessSensorPropertyInfo In wirelessProperties
                Try
                    ' Retrieve the wireless sensor's property
                    Dim prop = ObjectTools.GetObjectFromQuery(resource, wirelessProperty.BoundProperty, False)
                    If wirelessProperty.DefaultValue IsNot Nothing Then
                        ' Hidden properties get their default on every call, even on existing
                        ' resources. Visible ones are set only on a new resource, so user edits
                        ' survive.
                        If Not wirelessProperty.IsVisibleToUser OrElse isNewResource Then
                            If TypeOf prop Is ScalarWithUnitsProperty AndAlso CType(prop, ScalarWithUnitsProperty).Units IsNot Nothing Then
                                ' The default value defined in the XML definition file depends on the current "unit system" (SI or US)
                                ' The resource object must keep track of the correct base measurement
                                ' this is required whenever that unit system is changed by the user.            
                                Dim convertedValue As Double = Convert.ToDouble(wirelessProperty.DefaultValue, CultureInfo.InvariantCulture)
                                ' The default was parsed with the invariant culture, so "21.5"
                                ' reads the same on any locale. Here it is moved from the
                                ' definition's UnitId to the units the property currently shows.
                                ' For example, 21.5 in degrees Celsius becomes 70.7 if the
                                ' property is in degrees Fahrenheit.
                                CType(prop, ResourceProperty).Value = UnitsManager.ConvertValue(convertedValue,
                                      CType(wirelessProperty.UnitId, EngineeringUnits), CType(prop, ScalarWithUnitsProperty).Units.Id)
                            Else
                                ' Without units, the attribute string is assigned as read, with no
                                ' culture parsing.
                                CType(prop, ResourceProperty).Value = wirelessProperty.DefaultValue
                            End If
                        End If
                    End If
                    ' This block runs whether or not a default was applied, so existing resources
                    ' also get their base units and AutoConvert refreshed on every call.
                    If TypeOf prop Is ScalarWithUnitsProperty Then
                        Dim baseUnits As Unit
                        If resource.ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
                            ' Enum.Parse receives the UnitId number as text, which it accepts as a
                            ' numeric value. The base unit comes from the group of the definition
                            ' unit, picked by the project's measurement system, not from the unit
                            ' the property currently shows.
                            baseUnits = UnitsManager.GetUnit(CType([Enum].Parse(GetType(EngineeringUnits), wirelessProperty.UnitId), EngineeringUnits)).Group.BaseSiUnit
                        Else
                            baseUnits = UnitsManager.GetUnit(CType([Enum].Parse(GetType(EngineeringUnits), wirelessProperty.UnitId), EngineeringUnits)).Group.BaseUsUnit
                        End If
                        CType(prop, ScalarWithUnitsProperty).SetBaseUnits(baseUnits)
                        ' If unit is not synced with project unit, its units is like a normal enum
                        CType(prop, ScalarWithUnitsProperty).AutoConvert = wirelessProperty.IsSyncWithProjectUnit
                    End If
                Catch ex As Exception
                    ErrorManager.LogError(ex)
                    'No problem - the property may not be found for a different platform.
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Return the enumeration that has the specific key
        ''' </summary>
        ''' <param name="key">Key to look for the enumeration</param>
        ''' <returns>Enumeration object.</returns>
        Public Shared Function GetWirelessSensorEnumeration(key As String) As Enumeration
            ' Unlike the sensor lookup, keys match here without regard to case. With duplicate
            ' keys the first one loaded wins, and an unknown key returns Nothing.
            For Each enumeration As Enumeration In _WirelessSensorEnumerations
                If String.Equals(enumeration.Key, key, StringComparison.InvariantCultureIgnoreCase) Then
                    ' A clone is returned so callers can change it without altering the shared
                    ' list used by every later lookup.
                    Return enumeration.Clone()
                End If
            Next
            Return Nothing
        End Function

#End Region

    End Class

#Region "Classes - Structures - Enumerations"

    ' Structure that describe a wireless sensor property in a resource.
    Public Class BacnetWirelessSensorPropertyInfo

#Region "Member Variables"

        Private m_Type As BacnetWirelessSensorPropertyType
        Private m_Name As String
        Private m_NameSize As Integer
        Private m_BoundProperty As String
        Private m_UnitId As Integer
        Private m_MinimumValue As Double
        Private m_MaximumValue As Double
        ''' <summary>
        ''' Keys are the numbers parsed from the values attribute. Only the constructor fills this
        ''' dictionary.
        ''' </summary>
        Private ReadOnly m_EnumerationValues As New Dictionary(Of Double, String)
        Private m_RepeatNode As String
        Private m_DefaultValue As Object
        ' Components like SNI Programs Subset should be only visible to the user. They are not to be used or changed.
        ' In BACnet devices, there's always a template that provides a subset of these properties, so there's no need
        ' to display them in the NetView.
        Private m_IsVisible As Boolean
        Private m_IsSyncWithProjectUnit As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' Get the wireless sensor property type.
        ''' </summary>
        ''' <remarks>
        ''' Potential values are:
        ''' <list type="bullet">
        ''' <item>Enum</item>
        ''' <item>Unit</item>
        ''' <item>Boolean</item>
        ''' </list>        
        ''' </remarks>        
        Public ReadOnly Property Type() As BacnetWirelessSensorPropertyType
            Get
                Return m_Type
            End Get
        End Property

        ''' <summary>
        ''' Gets the wireless sensor property name.
        ''' </summary>                    
        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        ''' <summary>
        ''' Gets the wireless sensor property name size.
        ''' </summary>                    
        Public ReadOnly Property NameSize() As Integer
            Get
                Return m_NameSize
            End Get
        End Property

        ''' <summary>
        ''' Gets a string describing to which param property the given sensor property is bound.
        ''' </summary>                    
        Public ReadOnly Property BoundProperty() As String
            Get
                Return m_BoundProperty
            End Get
        End Property

        ''' <summary>
        ''' Gets a string describing the default/initial engineering unit for this property.
        ''' </summary>                    
        Public ReadOnly Property UnitId() As Integer
            Get
                Return m_UnitId
            End Get
        End Property

        ''' <summary>
        ''' Gets the property minimum value.
        ''' </summary>                    
        Public ReadOnly Property MinimumValue() As Double
            Get
                Return m_MinimumValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the property maximum value.
        ''' </summary>                    
        Public ReadOnly Property MaximumValue() As Double
            Get
                Return m_MaximumValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the property's potential enumeration values, if the property is of
        ''' type Enum.
        ''' </summary>                    
        Public ReadOnly Property EnumerationValues() As Dictionary(Of Double, String)
            Get
                Return m_EnumerationValues
            End Get
        End Property

        ''' <summary>
        ''' Gets the XmlNodeList containing potentially repeating nodes for the property binding.
        ''' </summary>                    
        Public ReadOnly Property RepeatNode() As String
            Get
                Return m_RepeatNode
            End Get
        End Property

        ''' <summary>
        ''' Says if the property is visible to the user in the NetView.
        ''' </summary>                    
        Public ReadOnly Property IsVisibleToUser() As Boolean
            Get
                Return m_IsVisible
            End Get
        End Property

        ''' <summary>
        ''' Gets the default value for this property. Normally based on the defined Type
        ''' However, in some combos there's no possible value assignationand default value stays null
        ''' </summary>                    
        Public ReadOnly Property DefaultValue() As Object
            Get
                Return m_DefaultValue
            End Get
        End Property

        ''' <summary>
        ''' Says if the property's unit is sync with project unit system
        ''' </summary>                    
        Public ReadOnly Property IsSyncWithProjectUnit() As Boolean
            Get
                Return m_IsSyncWithProjectUnit
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a BacnetWirelessSensorPropertyInfo instance from the given XML node, coming from the 
        ''' Wireless Sensors definition file.
        ''' </summary>                    
        ''' <param name="node">XmlNode containing wireless sensor property information.</param>                    
        Public Sub New(ByVal node As XmlNode)
            m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
            ' A missing nameSize gives -1. A non-numeric value throws, and the exception leaves
            ' this constructor to its caller.
            m_NameSize = Integer.Parse(XmlTools.GetAttributeValue("nameSize", node, -1))
            m_BoundProperty = XmlTools.GetAttributeValue("bindTo", node, String.Empty)
            m_UnitId = Integer.Parse(XmlTools.GetAttributeValue("unitId", node, EngineeringUnits.No_Units))
            ' The defaults are formatted with "r" so that Double.Parse gets back exactly
            ' Double.MinValue and Double.MaxValue. The general format rounds them to 15 digits,
            ' which overflows when parsed on .NET Framework.
            m_MinimumValue = Double.Parse(XmlTools.GetAttributeValue("minValue", node, Double.MinValue.ToString("r", CultureInfo.InvariantCulture)), CultureInfo.InvariantCulture)
            m_MaximumValue = Double.Parse(XmlTools.GetAttributeValue("maxValue", node, Double.MaxValue.ToString("r", CultureInfo.InvariantCulture)), CultureInfo.InvariantCulture)
            m_RepeatNode = XmlTools.GetAttributeValue("repeat", node, String.Empty)
            ' Without a value attribute, DefaultValue is Nothing, and ConfigureResourceProperties
            ' then leaves the bound property's value untouched.
            m_DefaultValue = XmlTools.GetAttributeValue("value", node, Nothing)
            m_IsSyncWithProjectUnit = CBool(XmlTools.GetAttributeValue("syncUnitWithProject", node, False))
            ' Only elements named UserProperty, in any case, are visible. Every other element name
            ' is hidden and has its default reapplied on each configuration.
            m_IsVisible = node.Name.Equals("UserProperty", StringComparison.InvariantCultureIgnoreCase)
            ' Without a type attribute, m_Type keeps the enumeration's zero value. The name is
            ' matched ignoring case, and an unknown name throws.
            If XmlTools.GetAttributeValue("type", node, String.Empty) <> String.Empty Then
                m_Type = CType([Enum].Parse(GetType(BacnetWirelessSensorPropertyType), XmlTools.GetAttributeValue("type", node), True), BacnetWirelessSensorPropertyType)
            End If
            ' The values attribute has the form "0=Off;1=On", giving keys 0 and 1 with the texts
            ' Off and On. An empty attribute yields one empty item, which is skipped.
            Dim values As String() = Split(XmlTools.GetAttributeValue("values", node, String.Empty), ";")
            For Each value As String In values
                Dim singleValue As String() = Split(value, "=")
                ' Items with no "=" or more than one are ignored, as are keys that do not parse as
                ' a number.
                If singleValue.Length = 2 Then
                    Dim key As Double
                    If Double.TryParse(singleValue(0), key) Then
                        ' A repeated key makes Dictionary.Add throw, which aborts this
                        ' constructor.
                        m_EnumerationValues.Add(key, singleValue(1))
                    End If
                End If
            Next
        End Sub

#End Region

    End Class

#End Region

End Namespace
