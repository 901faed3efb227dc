' Loads the wireless sensor definition file into one shared ShortStackWirelessSensorGroupInfo, and
' only once, from the shared constructor. It also offers lookups by equipment profile and a
' routine that writes default values and units onto a resource's properties. A load failure is
' logged and swallowed. The manager then keeps whatever groups and sensors were added before the
' failure, and FileVersion stays Nothing if the version was not yet read.
Imports Braretix.Shared

Namespace Configuration.ShortStack
Public NotInheritable Class ShortStackWirelessSensorManager

#Region "Properties"

    ''' <summary>
    ''' This initializer runs before the shared constructor body, so the loader can add into it.
    ''' </summary>
    Public Shared ReadOnly Property WirelessSensorInfo() As ShortStackWirelessSensorGroupInfo = New ShortStackWirelessSensorGroupInfo

    ''' <summary>
    ''' Stays Nothing until the file is opened and parsed; a missing fileVersion attribute gives
    ''' 0.0.0.
    ''' </summary>
    Private Shared _FileVersion As Version
    Public Shared ReadOnly Property FileVersion() As Version
        Get
            Return _FileVersion
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Runs once, before first use of any shared member, so every lookup sees the data as loaded.
    ''' </summary>
    Shared Sub New()
        ReadWirelessSensorsDefinition(GeneralSettings.WirelessSensorsFilePath)
    End Sub

    ''' <summary>
    ''' This constructor is private, so no instance can be made; all members are shared.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region

#Region "Private Functions"

    Private Shared Sub ReadWirelessSensorsDefinition(ByVal filePath As String)
        Try
            Dim wsDocument As New System.Xml.XmlDocument
            ' Load throws on a missing or malformed file, and the catch below logs it before
            ' anything is added.
            wsDocument.Load(filePath)

            'Read the file version
            _FileVersion = New Version(Xml.XmlTools.GetAttributeValue("fileVersion", wsDocument.SelectSingleNode("WirelessSensors"), "0.0.0"))

            'Load all the wireless sensor groups
            For Each groupNode As System.Xml.XmlNode In wsDocument.SelectNodes("/WirelessSensors/WirelessSensorGroup")
                ' Each group is built with Nothing as its first argument and added before any
                ' top-level sensor.
                Dim newGroup As ShortStackWirelessSensorGroupInfo = New ShortStackWirelessSensorGroupInfo(Nothing, groupNode)
                WirelessSensorInfo.Groups.Add(newGroup)
            Next

            'Load all the wireless sensors
            For Each wirelessSensorNode As System.Xml.XmlNode In wsDocument.SelectNodes("/WirelessSensors/WirelessSensor")
                ' Top-level sensors get Nothing as their group, so their Group property is
                ' Nothing.
                Dim newWirelessSensor = New ShortStackWirelessSensorInfo(Nothing, wirelessSensorNode)
                WirelessSensorInfo.Sensors.Add(newWirelessSensor)
            Next

        Catch ex As Exception
            ' Errors are logged and not rethrown, so a bad file does not stop the type from
            ' initializing.
            Runtime.ErrorManager.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Get the wireless sensor based on the equipment profile
    ''' provided.
    ''' </summary>
    ''' <param name="equipmentProfile">The equipment id.</param>
    Public Shared Function GetWirelessSensor(ByVal equipmentProfile As String) As ShortStackWirelessSensorInfo
        ' Delegates to the shared group info with the dash-separated profile text.
        Return WirelessSensorInfo.GetWirelessSensor(equipmentProfile)
    End Function

    ''' <summary>
    ''' Get the wireless sensor based on the equipment profile
    ''' provided.
    ''' </summary>
    ''' <param name="equipmentProfileValue">The equipment id.</param>
    Public Shared Function GetWirelessSensor(ByVal equipmentProfileValue As Integer) As ShortStackWirelessSensorInfo
        ' The same delegation, for the packed integer form of a profile.
        Return WirelessSensorInfo.GetWirelessSensor(equipmentProfileValue)
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Apply the standard configuration of the wireless property to the resource.
    ''' </summary>
    ''' <param name="resource">The resource.</param>
    ''' <param name="wirelessProperties">The wireless properties configuration.</param>
    ''' <param name="isNewResource">Used to know if default values should be applied.</param>
    Public Shared Sub ConfigureResourceProperties(ByVal resource As ShortStackResource,
                                                   ByVal wirelessProperties As List(Of ShortStackWirelessSensorPropertyInfo),
                                                   ByVal isNewResource As Boolean)

        ' Each property is handled on its own: a failure on one is logged or ignored, and the loop
        ' moves on to the next.
        For Each wirelessPropertyInfo As ShortStackWirelessSensorPropertyInfo In wirelessProperties
            Try
                ' BoundProperty is a query path resolved on the resource. An
                ' InvalidOperationException from anywhere in this loop body, not only from this
                ' call, is skipped silently.
                Dim resourceProperty As ResourceProperty = Tools.ObjectTools.GetObjectFromQuery(resource, wirelessPropertyInfo.BoundProperty, False)
                'Only change the default value if needed
                If (Not wirelessPropertyInfo.DefaultValue Is Nothing) Then
                    ' Hidden SystemProperty defaults are rewritten every time, while user-visible
                    ' ones are written only to a new resource, so an existing resource keeps its
                    ' value.
                    If (Not wirelessPropertyInfo.IsVisibleToUser OrElse isNewResource) Then
                        ' A units-bearing property needs a number, so the text default is parsed
                        ' invariantly and converted from the definition's unit to the property's
                        ' current unit. A non-numeric default throws, and the general catch logs
                        ' it.
                        If TypeOf resourceProperty Is Configuration.Common.ScalarWithUnitsProperty AndAlso
                            Not DirectCast(resourceProperty, Configuration.Common.ScalarWithUnitsProperty).Units Is Nothing Then
                            Dim defaultValueDouble As Double = Convert.ToDouble(wirelessPropertyInfo.DefaultValue, Globalization.CultureInfo.InvariantCulture)
                            resourceProperty.Value = Network.Data.Units.UnitsManager.ConvertValue(defaultValueDouble, wirelessPropertyInfo.UnitId, DirectCast(resourceProperty, Configuration.Common.ScalarWithUnitsProperty).Units.Id)
                        Else
                            ' Here the raw attribute value is assigned without conversion.
                            resourceProperty.Value = wirelessPropertyInfo.DefaultValue
                        End If
                    End If
                End If

                'Force units if any
                If TypeOf resourceProperty Is Configuration.Common.ScalarWithUnitsProperty Then
                    Dim baseUnit As Network.Data.Units.Unit
                    ' The project's measurement system picks the SI or the US base unit of the
                    ' group that holds the definition's unit.
                    If resource.ResourceManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.Metric Then
                        ' UnitId is turned into text for Enum.Parse, which accepts numeric
                        ' strings, so any integer becomes an EngineeringUnits value.
                        baseUnit = DirectCast(Network.Data.Units.UnitsManager.GetUnit(CType([Enum].Parse(GetType(Network.Data.Units.EngineeringUnits), wirelessPropertyInfo.UnitId), Network.Data.Units.EngineeringUnits)).Group.BaseSiUnit, Network.Data.Units.Unit)
                    Else
                        baseUnit = DirectCast(Network.Data.Units.UnitsManager.GetUnit(CType([Enum].Parse(GetType(Network.Data.Units.EngineeringUnits), wirelessPropertyInfo.UnitId), Network.Data.Units.EngineeringUnits)).Group.BaseUsUnit, Network.Data.Units.Unit)
                    End If
                    DirectCast(resourceProperty, Configuration.Common.ScalarWithUnitsProperty).SetBaseUnits(baseUnit)
                    ' AutoConvert follows the syncUnitWithProject attribute, which is False when
                    ' absent.
                    DirectCast(resourceProperty, Configuration.Common.ScalarWithUnitsProperty).AutoConvert = wirelessPropertyInfo.IsSyncWithProjectUnit
                End If

            Catch ex As InvalidOperationException
                '' Do nothing because this bind property doesn't exist on this resource.
            Catch ex As Exception
                Runtime.ErrorManager.LogError(ex)
            End Try
        Next

    End Sub

#End Region

End Class
End Namespace
