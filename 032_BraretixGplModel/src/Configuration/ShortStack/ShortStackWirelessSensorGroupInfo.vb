Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Configuration.ShortStack

    ''' <summary>
    ''' Information for a category of wireless sensors.
    ''' </summary>                    
    Public Class ShortStackWirelessSensorGroupInfo

#Region "Member Variables"

        Private m_ParentGroup As ShortStackWirelessSensorGroupInfo
        ''' <summary>
        ''' Both lists are created with the object and never replaced, so Groups and Sensors are
        ''' never Nothing.
        ''' </summary>
        Private m_Groups As New List(Of ShortStackWirelessSensorGroupInfo)
        Private m_Sensors As New List(Of ShortStackWirelessSensorInfo)
        Private m_Name As String

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the parent group, if there's one.
        ''' </summary>                    
        Public ReadOnly Property ParentGroup As ShortStackWirelessSensorGroupInfo
            Get
                Return m_ParentGroup
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of all sensor sub-groups for this group.
        ''' </summary>                    
        Public ReadOnly Property Groups() As List(Of ShortStackWirelessSensorGroupInfo)
            Get
                Return m_Groups
            End Get
        End Property

        ''' <summary>
        ''' Gets the list of all wireless sensors contained by this group.
        ''' </summary>                    
        Public ReadOnly Property Sensors() As List(Of ShortStackWirelessSensorInfo)
            Get
                Return m_Sensors
            End Get
        End Property

        ''' <summary>
        ''' Gets the group name.
        ''' </summary>                    
        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates a wireless sensor group information object.
        ''' </summary>                    
        Public Sub New()
            ' Should never be used, rather a sub-group should be created from a given XML node.
            m_Name = String.Empty
        End Sub

        ''' <summary>
        ''' Creates a wireless sensor group information object.
        ''' </summary>                    
        ''' <param name="parentGroup">The parent group (can be Nothing if this group is at the root level).</param>                    
        ''' <param name="node">The XML node describing the group.</param>                    
        Public Sub New(ByVal parentGroup As ShortStackWirelessSensorGroupInfo, ByVal node As XmlNode)
            ' Sub-groups keep a link to their parent, and root groups get Nothing.
            m_ParentGroup = parentGroup
            m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)

            ' Create sub-groups hierarchy
            For Each groupNode As XmlNode In node.SelectNodes("WirelessSensorGroup")
                ' The relative path matches only direct children, and each child recurses over its
                ' own children, so the XML nesting becomes the group tree.
                Dim group As ShortStackWirelessSensorGroupInfo = New ShortStackWirelessSensorGroupInfo(Me, groupNode)
                m_Groups.Add(group)
            Next

            ' Add all sensors of this group
            For Each sensorNode As XmlNode In node.SelectNodes("WirelessSensor")
                Dim sensor As ShortStackWirelessSensorInfo = New ShortStackWirelessSensorInfo(Me, sensorNode)
                m_Sensors.Add(sensor)
            Next
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Returns the sensor info that has a specific name (case sensitive).
        ''' </summary>                    
        ''' <param name="equipmentProfile">Equipment Profile</param>                    
        ''' <returns>ShortStackWirelessSensorsInfo</returns>                   
        Public Function GetWirelessSensor(ByVal equipmentProfile As String) As ShortStackWirelessSensorInfo
            ' The search is depth-first: this group's own sensors are checked before any
            ' sub-group. With duplicate profiles, the earliest match in that order wins, and
            ' Nothing means no match anywhere below.
            For Each sensor As ShortStackWirelessSensorInfo In Sensors
                If sensor.EquipmentProfile = equipmentProfile Then
                    Return sensor
                End If
            Next
            For Each group As ShortStackWirelessSensorGroupInfo In Groups
                Dim sensor = group.GetWirelessSensor(equipmentProfile)
                If sensor IsNot Nothing Then
                    Return sensor
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the sensor info that has a specific Equipment Profile value (Integer).
        ''' </summary>
        ''' <param name="equipmentProfileValue"></param>
        ''' <returns>ShortStackWirelessSensorsInfo</returns>
        Public Function GetWirelessSensor(ByVal equipmentProfileValue As Integer) As ShortStackWirelessSensorInfo
            ' Uses the same search order as the string lookup, comparing the integer
            ' EquipmentProfileValue instead.
            For Each sensor As ShortStackWirelessSensorInfo In Sensors
                If sensor.EquipmentProfileValue = equipmentProfileValue Then
                    Return sensor
                End If
            Next
            For Each group As ShortStackWirelessSensorGroupInfo In Groups
                Dim sensor = group.GetWirelessSensor(equipmentProfileValue)
                If sensor IsNot Nothing Then
                    Return sensor
                End If
            Next
            Return Nothing
        End Function

#End Region

    End Class
End Namespace
