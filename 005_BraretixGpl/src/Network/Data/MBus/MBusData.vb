' Reads M-Bus device and point descriptions from a device's REST cache into object models.
' MBusDeviceInfoCollection.ReadFromDevice fetches all devices and passes the "Devices" element to
' ObjectXmlHelper, and its ObjectXmlReader attribute names MBusDeviceInfoCollectionXmlReader.
' MBusDeviceInfo.ReadFromDevice refreshes one device by its UniqueId, then has its Points
' collection read that device's points. MBusPointInfoXmlReader validates each point field and
' gathers every problem into one ArgumentException, and both collection readers drop any item
' whose read throws. Request and parse failures are logged at Debug and rethrown as plain
' Exceptions naming the device.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports NLog
Imports RestSharp
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Text

Namespace Network.Data.MBus

    ''' <summary>
    ''' The attribute names MBusDeviceInfoCollectionXmlReader as the reader for this type; that
    ''' reader adds one item per "Device" child and never clears existing items.
    ''' </summary>
    <ObjectXmlReader(GetType(MBusDeviceInfoCollectionXmlReader))>
    Public Class MBusDeviceInfoCollection
        Inherits PowerList(Of MBusDeviceInfo)
        Implements IReadableObject

        ' Const values
        Const DiscoverAllDevicesRestPath = "protocols/m-bus/devices?encode=xml&$expand=*"

        ''' <summary>
        ''' Named "MBus.Discovery" through LoggerNameProvider; the XML readers log through this
        ''' instance by way of ObjectToRead.Logger.
        ''' </summary>
        Private m_Log As Logger

        Public ReadOnly Property Logger() As Logger
            Get
                Return m_Log
            End Get
        End Property

        Public Sub New()
            m_Log = LogManager.GetLogger(Braretix.Gpl.Logging.MBus.LoggerNameProvider.Discovery)

        End Sub

        ''' <summary>
        ''' Requests every device in one GET, then loads the "Devices" element into this collection.
        ''' Items already present are not cleared, so repeated calls add to what is held, and
        ''' OnInserting answers False for any device whose manufacturer and secondary address are
        ''' already present.
        ''' </summary>
        Public Overridable Sub ReadFromDevice(device As IDevice)

            ' Built with a type-name resolver over this assembly, the same kind each reader below
            ' returns as its default resolver.
            Dim multipleMBusDeviceInfo = New NameResolutionXmlDocument() With {
                        .NameResolver = New XmlTypeNameResolver(Assembly.GetExecutingAssembly())
                    }

            Try

                ' Send request
                Dim respose = device.GetService(Of IRestCommunicationService).SendGetRequest(Of List(Of String))(DiscoverAllDevicesRestPath, 1UI)
                ' LoadXml sits inside the Try, so malformed XML surfaces through the general Catch
                ' as an "Unknown error" wrapper rather than as an XmlException.
                multipleMBusDeviceInfo.LoadXml(respose.Content)

            Catch restException As RestRequestException

                ' The status code picks the wrapper. 404 means M-Bus is unsupported, and the
                ' thrown exception carries no inner exception. 500 keeps only the REST exception's
                ' inner exception. Any other code wraps the REST exception itself. Exceptions
                ' thrown here pass straight out, because a Catch block is not covered by its
                ' sibling Catch clauses.
                If restException.Response.StatusCode = Net.HttpStatusCode.NotFound Then
                    Dim message = String.Format("M-Bus not supported by '{0}'.", device.Name)
                    Logger.Debug(message, restException.InnerException)
                    Throw New Exception(message)
                ElseIf restException.Response.StatusCode = Net.HttpStatusCode.InternalServerError Then
                    Dim message = String.Format("Internal server error reading M-Bus devices from '{0}' cache.", device.Name)
                    Logger.Debug(message, restException.InnerException)
                    Throw New Exception(message, restException.InnerException)
                Else
                    Dim message = String.Format("Unknown error reading M-Bus devices from '{0}' cache.", device.Name)
                    Logger.Debug(message, restException)
                    Throw New Exception(message, restException)
                End If

            Catch ex As Exception
                ' Reached for anything raised in the Try other than RestRequestException, such as
                ' XML parse errors.
                Dim message = String.Format("Unknown error reading M-Bus devices from '{0}' cache.", device.Name)
                Logger.Debug(message, ex)
                Throw New Exception(message, ex)
            End Try

            ' Load device from XML
            ObjectXmlHelper.ReadFromXmlNode(Me, multipleMBusDeviceInfo.SelectSingleNode("Devices"))

        End Sub

        ''' <summary>
        ''' Duplicate identity is the pair of manufacturer and secondary address; PrimaryAddress,
        ''' speed, version and medium play no part.
        ''' </summary>
        Private Function IsAlreadyInCollection(ByVal deviceInfo As MBusDeviceInfo) As Boolean
            ' The full unsigned secondary address is compared, with no conversion to Integer.
            Return FindDeviceInfo(deviceInfo.ManufacturerId, deviceInfo.SecondaryAddress) IsNot Nothing
        End Function

        ''' <summary>
        ''' Linear scan that returns the first match, or Nothing. Example: secondary address 100
        ''' under manufacturer 1 and secondary address 100 under manufacturer 2 are two distinct
        ''' entries.
        ''' </summary>
        Public Function FindDeviceInfo(ByVal manufacturerId As UShort, ByVal secondaryAddress As UInteger) As MBusDeviceInfo
            Return Me.FirstOrDefault(Function(anyInfo As MBusDeviceInfo) anyInfo.ManufacturerId = manufacturerId AndAlso anyInfo.SecondaryAddress = secondaryAddress)
        End Function

        ''' <summary>
        ''' For a duplicate this answers False without consulting the base; otherwise the base's
        ''' answer is returned. The check needs the key to be set before insertion, and the readers
        ''' add items only after filling them.
        ''' </summary>
        Protected Overrides Function OnInserting(index As Integer, value As MBusDeviceInfo) As Boolean

            If IsAlreadyInCollection(value) Then
                Return False
            End If

            Return MyBase.OnInserting(index, value)

        End Function

    End Class

    ' Define how we should read the object from the device
    <ObjectXmlReader(GetType(MBusDeviceInfoXmlReader))>
    Public Class MBusDeviceInfo
        Implements IReadableObject

        Private ReadOnly Property DiscoverDeviceInfoRestPath() As String
            Get
                Return _DiscoverDeviceInfoRestPath
            End Get
        End Property

        ''' <summary>
        ''' The {0} slot is filled with UniqueId in decimal; for ManufacturerId 2 and
        ''' SecondaryAddress 5 the path segment is devices/8589934597.
        ''' </summary>
        Private _DiscoverDeviceInfoRestPath As String = "protocols/m-bus/devices/{0}?encode=xml&$expand=*($levels=1)"

        ' Device member
        Private m_Log As Logger
        ''' <summary>
        ''' Created once in the constructor through CreateMBusPointInfoCollection; subclasses pick
        ''' the collection type by overriding that factory.
        ''' </summary>
        Private m_Points As MBusPointInfoCollection

        ' First level properties
        Public Property PrimaryAddress() As Byte
        Public Property SecondaryAddress() As UInteger

        Public Property CommunicationSpeed() As MBusSerialSpeed

        Public ReadOnly Property CommunicationSpeedAsString() As String
            Get
                Return EnumTools.GetEnumMemberDescription(GetType(MBusSerialSpeed), CommunicationSpeed)
            End Get
        End Property

        Public Property ManufacturerId() As UShort

        Public ReadOnly Property ManufacturerIdAsString() As String
            Get
                Return MBusManufacturerIdHelper.ConvertManufacturerIdFromValue(ManufacturerId)
            End Get
        End Property

        Public Property Version() As Byte
        Public Property Medium() As Byte

        ''' <summary>
        ''' Looks up Medium by numeric value among the medium types listed by MBusDeviceResource.
        ''' With no match, the raw byte is returned through implicit conversion, so Medium 7 with no
        ''' listed entry yields "7".
        ''' </summary>
        Public Overridable ReadOnly Property MediumAsString() As String
            Get
                Dim item = MBusDeviceResource.GetMediumTypes().FirstOrDefault(Function(e As PropertyEnumMember) e.NumericValue = Medium)
                If item IsNot Nothing Then
                    Return item.Name
                Else
                    Return Medium
                End If
            End Get
        End Property

        ' Sub collection
        Public ReadOnly Property Points() As MBusPointInfoCollection
            Get
                Return m_Points
            End Get
        End Property

        ''' <summary>
        ''' Packs ManufacturerId into bits 32 to 47 and SecondaryAddress into the low 32 bits, and
        ''' the UInteger widens with no sign extension. Example: manufacturer 2 and secondary 5 give
        ''' 2 &lt;&lt; 32 Or 5 = 8589934597. Each pair used by FindDeviceInfo maps to exactly one
        ''' value.
        ''' </summary>
        Public Overridable ReadOnly Property UniqueId() As ULong
            Get
                Return (CType(ManufacturerId, ULong) << 32) Or SecondaryAddress
            End Get
        End Property

        Public ReadOnly Property Logger() As Logger
            Get
                Return m_Log
            End Get
        End Property

        ''' <summary>
        ''' Each instance gets its own discovery logger and an empty points collection before any
        ''' read.
        ''' </summary>
        Public Sub New()
            m_Log = LogManager.GetLogger(Braretix.Gpl.Logging.MBus.LoggerNameProvider.Discovery)
            m_Points = CreateMBusPointInfoCollection()
        End Sub

        Protected Overridable Function CreateMBusPointInfoCollection() As MBusPointInfoCollection
            Return New MBusPointInfoCollection()
        End Function

        ''' <summary>
        ''' Works in two phases: the device's own properties are fetched and read into this object
        ''' first, then its points. Each phase has its own error wrapping, and a points failure
        ''' leaves the property values from the first phase in place. UniqueId is computed for the
        ''' request path, so ManufacturerId and SecondaryAddress must already be set.
        ''' </summary>
        Public Overridable Sub ReadFromDevice(device As IDevice)
            Dim singleMBusDeviceInfo = New NameResolutionXmlDocument() With {
                        .NameResolver = New XmlTypeNameResolver(Assembly.GetExecutingAssembly())
                    }

            Try
                ' Send request
                Dim respose = device.GetService(Of IRestCommunicationService).SendGetRequest(Of List(Of String))(String.Format(DiscoverDeviceInfoRestPath, UniqueId), 1UI)
                singleMBusDeviceInfo.LoadXml(respose.Content)
                ' Reading into Me happens inside the Try, so a failure while mapping the "Device"
                ' element is also reported as an unknown error.
                ObjectXmlHelper.ReadFromXmlNode(Me, singleMBusDeviceInfo.SelectSingleNode("Device"))

            Catch restException As RestRequestException

                If restException.Response.StatusCode = Net.HttpStatusCode.NotFound Then
                    Dim message = String.Format("M-Bus not supported by '{0}'.", device.Name)
                    Logger.Debug(message, restException.InnerException)
                    Throw New Exception(message)
                ElseIf restException.Response.StatusCode = Net.HttpStatusCode.InternalServerError Then
                    Dim message = String.Format("Internal server error reading M-Bus device '{0}' from '{1}' cache.", ToString(), device.Name)
                    Logger.Debug(message, restException.InnerException)
                    Throw New Exception(message, restException.InnerException)
                Else
                    Dim message = String.Format("Unknown error reading M-Bus device '{0}' from '{1}' cache.", ToString(), device.Name)
                    Logger.Debug(message, restException)
                    Throw New Exception(message, restException)
                End If

            Catch ex As Exception
                Dim message = String.Format("Unknown error reading M-Bus device '{0}' from '{1}' cache.", ToString(), device.Name)
                Logger.Debug(message, ex)
                Throw New Exception(message, ex)
            End Try

            Try
                ' CLng cannot overflow here: ManufacturerId is at most 65535, so UniqueId stays
                ' below 2^48, well inside the range of Long.
                Points.ReadFromDevice(device, CLng(UniqueId))

            Catch ex As Exception
                Dim message = String.Format("Unknown error reading M-Bus device '{0}' points from '{1}' cache.", ToString(), device.Name)
                Logger.Debug(message, ex)
                Throw New Exception(message, ex)
            End Try

        End Sub

#Region "Exposition"

        ''' <summary>
        ''' Copies the six scalar properties only. Points and the logger stay this instance's own,
        ''' and UniqueId follows the copied manufacturer and secondary address.
        ''' </summary>
        Public Sub CopyFrom(ByVal otherDeviceInfo As MBusDeviceInfo)

            Me.PrimaryAddress = otherDeviceInfo.PrimaryAddress
            Me.SecondaryAddress = otherDeviceInfo.SecondaryAddress

            Me.CommunicationSpeed = otherDeviceInfo.CommunicationSpeed

            Me.ManufacturerId = otherDeviceInfo.ManufacturerId

            Me.Version = otherDeviceInfo.Version
            Me.Medium = otherDeviceInfo.Medium

        End Sub

#End Region

        ''' <summary>
        ''' Used in the ReadFromDevice error messages to identify the device.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("Primary Address = {0} Secondary Address = {1} Manufacturer ID = {2}", PrimaryAddress, SecondaryAddress, ManufacturerIdAsString)
        End Function

        ''' <summary>
        ''' Looks up a public property by exact, case-sensitive name: "Medium" gives True, while
        ''' "medium" and the private DiscoverDeviceInfoRestPath give False. Exceptions from
        ''' GetProperty, such as for a Nothing name, are swallowed and answer False.
        ''' </summary>
        Public Shared Function IsPropertySupported(ByVal propertyName As String) As Boolean
            Try
                If GetType(MBusDeviceInfo).GetProperty(propertyName) IsNot Nothing Then
                    Return True
                End If
            Catch ex As Exception

            End Try

            Return False

        End Function

    End Class

    ''' <summary>
    ''' Fills an MBusPointInfoCollection from XML: it clears the collection, then adds one
    ''' MBusPointInfo per "Point" child, each read through ObjectXmlHelper.
    ''' </summary>
    Public Class MBusPointInfoCollectionXmlReader
        Inherits GenericXmlReader(Of MBusPointInfoCollection)

        Public Sub New()
        End Sub

        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver() As XmlTypeNameResolver
            Get
                Return New XmlTypeNameResolver(Assembly.GetExecutingAssembly())
            End Get
        End Property

        Protected Overrides Sub InternalReadFromXmlNode(node As XmlNode, inContainerNode As Boolean)
            ' When inContainerNode is True, the given node holds a "Points" child to read;
            ' otherwise the node is the points element itself.
            ReadCollectionFromXmlNode(If(inContainerNode, GetRootXmlElementNode(node), node))
        End Sub

        Private Sub ReadCollectionFromXmlNode(node As XmlNode)
            ' Returning before Clear means a missing node keeps the collection's current contents.
            If node Is Nothing Then
                Me.ObjectToRead.Logger.Debug(String.Format("Failed to read {0} from XmlNode ({1} is nothing)", Me.ObjectToRead.[GetType]().Name, NameOf(node)))
                Return
            End If

            ' Clear collection
            Me.ObjectToRead.Clear()

            ' Load point
            For Each pointNode In node.SelectNodes("Point")
                ' Each element gets a fresh point, which is added only after its read succeeds, so
                ' a point that fails validation is discarded while the rest still load.
                Dim point As New MBusPointInfo()
                Try
                    ObjectXmlHelper.ReadFromXmlNode(point, DirectCast(pointNode, XmlNode))
                    Me.ObjectToRead.Add(point)
                Catch ex As Exception
                End Try
            Next
        End Sub

        Protected Overridable Function GetRootXmlElementNode(node As XmlNode) As XmlNode
            Return node.SelectSingleNode("Points")
        End Function
    End Class

    ''' <summary>
    ''' Works like the points reader but for devices, and it does not clear the collection first, so
    ''' each read adds to the existing items.
    ''' </summary>
    Public Class MBusDeviceInfoCollectionXmlReader
        Inherits GenericXmlReader(Of MBusDeviceInfoCollection)

        Public Sub New()
        End Sub

        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver() As XmlTypeNameResolver
            Get
                Return New XmlTypeNameResolver(Assembly.GetExecutingAssembly())
            End Get
        End Property

        Protected Overrides Sub InternalReadFromXmlNode(node As XmlNode, inContainerNode As Boolean)
            ReadCollectionFromXmlNode(If(inContainerNode, GetRootXmlElementNode(node), node))
        End Sub

        Private Sub ReadCollectionFromXmlNode(node As XmlNode)
            If node Is Nothing Then
                Me.ObjectToRead.Logger.Debug(String.Format("Failed to read {0} from XmlNode ({1} is nothing)", Me.ObjectToRead.[GetType]().Name, NameOf(node)))
                Return
            End If

            ' Load device
            For Each deviceNode In node.SelectNodes("Device")
                ' Each device is fully read before Add, so OnInserting sees its manufacturer and
                ' secondary address when checking for duplicates; a device whose read throws is
                ' skipped.
                Dim deviceInfo As New MBusDeviceInfo()
                Try
                    ObjectXmlHelper.ReadFromXmlNode(deviceInfo, DirectCast(deviceNode, XmlNode))
                    Me.ObjectToRead.Add(deviceInfo)
                Catch ex As Exception
                End Try
            Next
        End Sub

        Protected Overridable Function GetRootXmlElementNode(node As XmlNode) As XmlNode
            Return node.SelectSingleNode("Devices")
        End Function
    End Class

    ''' <summary>
    ''' Reads one point's fields from XML into ObjectToRead, checking each field as it goes.
    ''' </summary>
    Public Class MBusPointInfoXmlReader
        Inherits GenericXmlReader(Of MBusPointInfo)

        Public Sub New()
        End Sub

        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver() As XmlTypeNameResolver
            Get
                Return New XmlTypeNameResolver(Assembly.GetExecutingAssembly())
            End Get
        End Property

        Protected Overrides Sub InternalReadFromXmlNode(node As XmlNode, inContainerNode As Boolean)
            ReadPropertiesFromXmlNode(If(inContainerNode, GetRootXmlElementNode(node), node))
        End Sub

        ''' <summary>
        ''' Each element is optional, and an absent one leaves its field at its prior value. A
        ''' failed TryParse still writes 0 into the field, and the problem is logged and added to
        ''' errorMessage so that all problems are reported together at the end.
        ''' </summary>
        Protected Overridable Sub ReadPropertiesFromXmlNode(node As XmlNode)

            Dim errorMessage As New StringBuilder()

            Dim functionNode As XmlNode = node.SelectSingleNode("Function")
            If functionNode IsNot Nothing Then
                If Not Integer.TryParse(functionNode.InnerText, ObjectToRead.FunctionField) Then
                    Dim pattern = String.Format("Function value '{0}' is not a valid format.", functionNode.InnerText)
                    ObjectToRead.Logger.Debug(pattern)
                    errorMessage.AppendLine(pattern)
                ElseIf Not [Enum].IsDefined(GetType(MBusPointFunctionField), ObjectToRead.FunctionField) Then
                    Dim pattern = String.Format("Function value '{0}' is not a valid M-Bus function.", functionNode.InnerText)
                    ObjectToRead.Logger.Debug(pattern)
                    errorMessage.AppendLine(pattern)
                End If
            End If

            Dim tariffNode As XmlNode = node.SelectSingleNode("Tariff")
            If tariffNode IsNot Nothing Then
                If Not Integer.TryParse(tariffNode.InnerText, ObjectToRead.Tariff) Then
                    Dim pattern = String.Format("Tariff value '{0}' is not a valid format.", tariffNode.InnerText)
                    ObjectToRead.Logger.Debug(pattern)
                    errorMessage.AppendLine(pattern)
                End If
            End If

            Dim storageNode As XmlNode = node.SelectSingleNode("StorageNumber")
            If storageNode IsNot Nothing Then
                If Not Long.TryParse(storageNode.InnerText, ObjectToRead.StorageNumber) Then
                    Dim pattern = String.Format("StorageNumber value '{0}' is not a valid format.", storageNode.InnerText)
                    ObjectToRead.Logger.Debug(pattern)
                    errorMessage.AppendLine(pattern)
                End If
            End If

            Dim deviceSubUnitNode As XmlNode = node.SelectSingleNode("DeviceSubUnit")
            If deviceSubUnitNode IsNot Nothing Then
                If Not Integer.TryParse(deviceSubUnitNode.InnerText, ObjectToRead.DeviceSubunit) Then
                    Dim pattern = String.Format("Device Subunit value '{0}' is not a valid format.", deviceSubUnitNode.InnerText)
                    ObjectToRead.Logger.Debug(pattern)
                    errorMessage.AppendLine(pattern)
                End If
            End If

            Dim vifNode As XmlNode = node.SelectSingleNode("Vif")
            If vifNode IsNot Nothing Then
                ' VIF is parsed as hex without a prefix: "1F" gives 31, while "0x1F" fails.
                If Not Byte.TryParse(vifNode.InnerText, Globalization.NumberStyles.HexNumber, Nothing, ObjectToRead.VIF) Then
                    Dim pattern = String.Format("VIF value '{0}' is not a valid format.", vifNode.InnerText)
                    ObjectToRead.Logger.Debug(pattern)
                    errorMessage.AppendLine(pattern)
                End If
            End If

            ' For standard VIF points, Unit and AddInfo are read and validated; other points read
            ' the Vife byte list instead.
            If ObjectToRead.IsStandardVifSelected Then

                Dim unitNode As XmlNode = node.SelectSingleNode("Unit")
                ' Stays Nothing when Unit is absent, unparsable or unknown, and that state selects
                ' the AddInfo rule below.
                Dim pointUnitInfo As MBusPointUnitInfo = Nothing
                If unitNode IsNot Nothing Then
                    If Not Integer.TryParse(unitNode.InnerText, ObjectToRead.Unit) Then
                        Dim pattern = String.Format("Unit value '{0}' is not a valid format.", unitNode.InnerText)
                        ObjectToRead.Logger.Debug(pattern)
                        errorMessage.AppendLine(pattern)
                    Else

                        pointUnitInfo = MBusPointUnitManager.GetUnitInfo(ObjectToRead.Unit)

                        If pointUnitInfo Is Nothing Then
                            Dim pattern = String.Format("Unit value '{0}' is not a valid M-Bus unit.", unitNode.InnerText)
                            ObjectToRead.Logger.Debug(pattern)
                            errorMessage.AppendLine(pattern)
                        End If

                    End If
                End If

                Dim additionalInfoNode As XmlNode = node.SelectSingleNode("AddInfo")
                If additionalInfoNode IsNot Nothing Then

                    If Not Integer.TryParse(additionalInfoNode.InnerText, ObjectToRead.AdditionalInfo) Then
                        Dim pattern = String.Format("AddInfo value '{0}' is not a valid format.", additionalInfoNode.InnerText)
                        ObjectToRead.Logger.Debug(pattern)
                        errorMessage.AppendLine(pattern)
                    Else

                        ' The AddInfo rule depends on the unit. With no unit info it must be 255.
                        ' For a unit without an additional info group it must be 0. For a unit
                        ' with a group it must equal one member's value. Example: a unit with
                        ' members 0 and 1 and AddInfo 2 fails the third rule.
                        If pointUnitInfo Is Nothing AndAlso ObjectToRead.AdditionalInfo <> 255 Then
                            Dim pattern = String.Format("AddInfo value '{0}' is not indicating that M-Bus unit is not supported.", additionalInfoNode.InnerText)
                            ObjectToRead.Logger.Debug(pattern)
                            errorMessage.AppendLine(pattern)
                        ElseIf pointUnitInfo IsNot Nothing AndAlso (Not pointUnitInfo.HasAdditionalInfo) AndAlso ObjectToRead.AdditionalInfo <> 0 Then
                            Dim pattern = String.Format("AddInfo value '{0}' is not indicating that it is not required by M-Bus unit '{1}'.", additionalInfoNode.InnerText, pointUnitInfo.EngineeringUnit.Name)
                            ObjectToRead.Logger.Debug(pattern)
                            errorMessage.AppendLine(pattern)
                        ElseIf pointUnitInfo IsNot Nothing AndAlso pointUnitInfo.HasAdditionalInfo AndAlso (Not pointUnitInfo.AdditionalInfoMembers.Any(Function(anyAddInfo) anyAddInfo.NumericValue = ObjectToRead.AdditionalInfo)) Then
                            Dim pattern = String.Format("AddInfo value '{0}' is not in the range of valid values for M-Bus unit '{1}'.", additionalInfoNode.InnerText, pointUnitInfo.EngineeringUnit.Name)
                            ObjectToRead.Logger.Debug(pattern)
                            errorMessage.AppendLine(pattern)
                        End If

                    End If
                End If
            Else
                ' Each byte's text is padded to two characters and uppercased, then appended to
                ' VIFE, which is extended rather than reset. Example: bytes "a" and "1f" append
                ' "0A1F". Only one-character texts are padded; texts of other lengths are appended
                ' as they are.
                For Each vifeElpsNode As XmlNode In node.SelectNodes("Vife/Byte")
                    ' Need 2 character by byte instead of 1.
                    If vifeElpsNode.InnerText.Count = 1 Then
                        ' Add extra char 0 
                        ObjectToRead.VIFE &= "0"
                    End If
                    ObjectToRead.VIFE &= vifeElpsNode.InnerText.ToUpper()

                Next
            End If

            ' If error raise exception
            If errorMessage.Length > 0 Then
                ' Raised after every field has been tried, so ObjectToRead already holds the
                ' values that did parse; the messages arrive one per line.
                Throw New ArgumentException(errorMessage.ToString())
            End If

        End Sub

        ''' <summary>
        ''' Used when inContainerNode is True to find the "Point" element inside the given node.
        ''' </summary>
        Protected Overridable Function GetRootXmlElementNode(node As XmlNode) As XmlNode
            Return node.SelectSingleNode("Point")
        End Function
    End Class

End Namespace
