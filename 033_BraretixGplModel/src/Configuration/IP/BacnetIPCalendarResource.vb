' Models a BACnet/IP calendar object resource whose content is kept as an XML string in the
' XmlConfiguration property. When that XML is edited, the resource takes its name from the root
' Calendar element's name attribute, saves the property and notifies the project. Serialization
' writes the XML as an outerable object under a file name built from the resource index. While the
' device is being configured, a flag makes the file entry come from this resource's own XML writer
' output instead of the base implementation. Validation runs the platform's transform service on
' the XML and turns its known failures into configuration errors, and the CRC test always throws.
#Region " Imports "

Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data.Bacnet

#End Region

Namespace Configuration.IP

    <Serializable()>
    <Description("Calendar")>
    <IncludeInStatistics(True)>
    <DefaultResourceMode(ResourceMode.None Or ResourceMode.GreenLine Or ResourceMode.BACnetIP)>
    <ResourceConfigurationInfo("Calendar")>
    <ResourceBlockInfo(GetType(BacnetIPCalendar))>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(BacnetIPCalendarResourceXmlWriter))>
    Public Class BacnetIPCalendarResource
        Inherits BacnetIPObjectResource
        Implements ICalendarXmlConfigurationResource
        Implements IDeviceDataCrcProtection

#Region " Attributes "

        ''' <summary>
        ''' True only while InternalConfigureDevice runs, and CreateDeviceFileEntryForResource reads
        ''' it to choose which entry to build. It is not serialized, so a deserialized instance
        ''' starts at False.
        ''' </summary>
        <NonSerialized()>
        Private m_DisabledConfigureData As Boolean = False

#End Region 'Attributes

#Region " Properties "

        Public Overrides ReadOnly Property ObjectType() As ObjectType
            Get
                Return ObjectType.Calendar
            End Get
        End Property

        Public Overrides ReadOnly Property SummarizedObjectIdentification() As String
            Get
                ' Index is zero-based and the label is one-based, so index 0 gives "CAL1".
                Return "CAL" & (Me.Index + 1)
            End Get
        End Property

        <XmlVisible(False)>
        Public Overridable ReadOnly Property XmlConfiguration As StringProperty Implements ICalendarXmlConfigurationResource.XmlConfiguration
            Get
                ' The key must match the name registered in InitializeProperties.
                Return DirectCast(MyBase.Properties("XmlConfiguration"), StringProperty)
            End Get
        End Property

#Region " ICalendarXmlConfigurationResource interface "


        ''' <summary>
        ''' The interface's Name and Index are implemented privately, so they are reachable only
        ''' through ICalendarXmlConfigurationResource and add no public members.
        ''' </summary>
        Private ReadOnly Property ICalendarXmlConfigurationResource_Name As String Implements ICalendarXmlConfigurationResource.Name
            Get
                Return Me.Name
            End Get
        End Property

        Private ReadOnly Property ICalendarXmlConfigurationResource_Index As Integer Implements ICalendarXmlConfigurationResource.Index
            Get
                Return MyBase.Index
            End Get
        End Property

#End Region 'ICalendarXmlConfigurationResource interface

        Public ReadOnly Property DisabledConfigureData As Boolean
            Get
                Return Me.m_DisabledConfigureData
            End Get
        End Property

#End Region 'Properties

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#Region " Methods "

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            Me.Properties.Add(New StringProperty(Me, "XmlConfiguration"))
        End Sub

        ''' <summary>
        ''' Serializes a property.
        ''' </summary>
        ''' <param name="prop">Object property to serialize.</param>
        ''' <param name="info">Serialization information storage.</param>
        Protected Overrides Sub SerializeProperty(prop As [Shared].Properties.ObjectProperty, info As System.Runtime.Serialization.SerializationInfo)
            If prop Is Me.XmlConfiguration Then
                ' For index 2 this gives Config\IP\Schedules\Calendar3.xml. Every other property
                ' goes through the base serialization.
                Dim externalName = String.Format("Config\IP\Schedules\Calendar{0}.xml", Me.Index + 1)
                info.AddValue(Me.XmlConfiguration.Name, New [Shared].Serialization.Xml.OuterableObject(externalName, Me.XmlConfiguration.GetSerializedValue(String.Empty)))
            Else
                MyBase.SerializeProperty(prop, info)
            End If
        End Sub

        Protected Overrides Sub InternalConfigureDevice(platform As Platforms.Platform)
            ' The flag is raised before the base configuration runs, so any file entry created
            ' during that run is built from the XML writer output.
            Me.m_DisabledConfigureData = True
            Try
                MyBase.InternalConfigureDevice(platform)
            Finally
                Me.m_DisabledConfigureData = False
            End Try
        End Sub

        ''' <summary>
        ''' Creates the file entry to send to the CCM.
        ''' </summary>
        ''' <returns>File entry if the file should be sent to the CCM, otherwise null (Nothing in Vb.Net)</returns>
        Protected Overrides Function CreateDeviceFileEntryForResource() As IDeviceFileEntry
            ' Outside a device configuration run, the base entry is used unchanged.
            If Not Me.DisabledConfigureData Then
                Return MyBase.CreateDeviceFileEntryForResource()
            End If

            Dim filePath = Me.GetDeviceFilePath()
            ' Without a device file path there is nothing to send, so Nothing is returned.
            If String.IsNullOrEmpty(filePath) Then
                Return Nothing
            End If

            Dim stream = New MemoryStream()
            ' The whole resource is rendered by the object XML writer and encoded as UTF-8 bytes
            ' for the entry's stream.
            Dim buffer = Encoding.UTF8.GetBytes([Shared].Properties.ObjectXmlHelper.WriteToXml(Me))
            stream.Write(buffer, 0, buffer.Length)
            Return New DeviceFileEntry(filePath, stream, True, Me)
        End Function

        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            ' The null check covers a change notification arriving while XmlConfiguration is
            ' unavailable. The steps run in order: rename, then commit the property, then notify
            ' the project.
            If Me.XmlConfiguration IsNot Nothing AndAlso e.PropertyName.Equals(Me.XmlConfiguration.Name) Then
                Me.UpdateResourceName()
                Me.XmlConfiguration.Save()
                Me.Project.NotifyProjectChanged()
            End If
        End Sub

        Private Sub UpdateResourceName()
            If Not String.IsNullOrEmpty(Me.XmlConfiguration.Value) Then
                Dim xmlDoc = New System.Xml.XmlDocument()
                ' LoadXml throws on malformed XML, and the exception then skips the Save and the
                ' project notification in OnPropertyChanged.
                xmlDoc.LoadXml(Me.XmlConfiguration.Value)
                ' For <Calendar name="Holidays">, both Name and ObjectName become "Holidays". An
                ' empty or missing attribute leaves both unchanged.
                Dim newName = [Shared].Xml.XmlTools.GetAttributeValue("name", xmlDoc.SelectSingleNode("/Calendar"))
                If Not String.IsNullOrEmpty(newName) Then
                    Me.Name = newName
                    Me.ObjectName.Value = newName
                End If
            End If
        End Sub

        ''' <summary>
        ''' Validates the resource configuration.
        ''' </summary>
        ''' <param name="platform">The resource platform.</param>
        ''' <remarks>This method should contain only the resource specific validation
        ''' The inherited class should call MyBase.ValidateConfiguration to make sure
        ''' it performs the generic validation controls.</remarks>
        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)

            ' Validation builds the device XML and discards the result, so only the exceptions
            ' from the transform count.
            Me.ValidateSchedulerConfiguration()
        End Sub

        Private Sub ValidateSchedulerConfiguration()
            Me.GetSchedulerDeviceConfiguration()
        End Sub

#Region " Service "

        ''' <summary>
        ''' Get the XML file configuration
        ''' </summary>
        Public Overridable Function GetSchedulerDeviceConfiguration() As String
            Dim xmlConfig As String = Me.XmlConfiguration.Value
            If String.IsNullOrEmpty(xmlConfig) Then
                Return String.Empty
            Else
                'Transform the XML to device xml
                Dim xmlDatabaseService = Me.DevicePlatform?.GetService(Of ICalendarXmlDatabaseTransformService)()
                If xmlDatabaseService Is Nothing Then
                    Return String.Empty
                End If

                Try
                    Return xmlDatabaseService.TransformCalendarXmlToDeviceXml(xmlConfig)
                Catch ex As Exception
                    ' Only these two exception types are wrapped, with the one-based calendar
                    ' number and the original exception kept as the inner exception. Any other
                    ' exception is rethrown with Throw, which keeps its stack trace.
                    If TypeOf ex Is DeviceRequestException OrElse TypeOf ex Is InvalidOperationException Then
                        Throw New InvalidConfigurationException([String].Format("There are some errors in the configuration of the calendar {0} that prevent sending it to the controller.", Me.Index + 1), ex)
                    Else
                        Throw
                    End If
                End Try
            End If
        End Function

#End Region 'Service

#End Region 'Methods

#Region " IDeviceDataCrcProtection implementation "

        Private Sub IDeviceDataCrcProtection_CrcTest(deviceCrc As UInteger, platform As Platforms.Platform) Implements IDeviceDataCrcProtection.CrcTest
            ' deviceCrc is never compared. Without XML the operation is cancelled; with XML, an
            ' InvalidConfigurationException points the user to the schedule synchronization
            ' option.
            If Me.XmlConfiguration Is Nothing OrElse String.IsNullOrEmpty(Me.XmlConfiguration.Value) Then
                Throw New OperationCanceledException(String.Format("Calendar {0} data have not been sent to device.", Me.Index + 1))
            Else
                Throw New InvalidConfigurationException(String.Format("Calendar {0} has not been sent to device. Choose the ‘Send schedule's configuration’ synchronization option to proceed.", Me.Index + 1))
            End If
        End Sub

#End Region 'IDeviceDataCrcProtection

    End Class


End Namespace
