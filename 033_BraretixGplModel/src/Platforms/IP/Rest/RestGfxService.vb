' Implements the graphics engine service over the device's REST API. Each operation becomes a
' request on the owner's REST communication service, and the text, XML or JSON reply is parsed.
' The constructor installs a shared error handler that turns HTTP 403 failures into a privileges
' message, taking details from the response body when present. Read operations build typed
' results: ResourceInfo lists from tab-separated text, TrendLogRecord lists from JSON and
' ResourceValue lists from XML. Command operations post empty or small XML bodies, and the generic
' requests built here ask for API version 1.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Newtonsoft.Json
Imports RestSharp
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace Platforms.IP.Rest
    ''' <summary>
    ''' Error handler shared through Instance; the private constructor prevents creating other
    ''' instances.
    ''' </summary>
    Public NotInheritable Class GfxRestRequestErrorHandler
        Inherits DefaultRestRequestErrorHandler

        Private Sub New()
            ' Do nothing
        End Sub

        ''' <summary>
        ''' Used when the 403 response carries no readable details field.
        ''' </summary>
        Private Const DefaultErrorMessage As String = "If you are using the factory default user and password, consider changing them"

        Private Shared _Instance As GfxRestRequestErrorHandler

        ''' <summary>
        ''' Creates the handler on first access and returns that same instance afterwards.
        ''' </summary>
        Public Shared ReadOnly Property Instance As GfxRestRequestErrorHandler
            Get
                If _Instance Is Nothing Then
                    _Instance = New GfxRestRequestErrorHandler()
                End If

                Return _Instance
            End Get
        End Property

        ''' <summary>
        ''' For 403 Forbidden responses, builds a message from the request method and URI followed
        ''' by the details text from the JSON body, or by the default hint when it cannot be read.
        ''' Every other status is left to the base handler.
        ''' </summary>
        Protected Overrides Function FormatException([error] As Network.Data.Rest.Services.RestRequestError) As String
            If [error].Response.StatusCode = System.Net.HttpStatusCode.Forbidden Then
                Dim message As String = DefaultErrorMessage
                TryReadErrorMessageFromResponse([error].Response, message)

                Return String.Format("Insufficient privileges to process the request {0} {1}. {2}.", [error].RequestMehodAsString, [error].RequestUriAsString, message)
            Else
                Return MyBase.FormatException([error])
            End If
        End Function

        ''' <summary>
        ''' Reads the details property of a JSON object body into message. Returns False and leaves
        ''' message unchanged when the body cannot be parsed as a JSON object or has no details; any
        ''' exception is swallowed here.
        ''' </summary>
        Private Function TryReadErrorMessageFromResponse(response As RestSharp.IRestResponse, ByRef message As String) As Boolean
            Try
                Dim details As String = CType(Newtonsoft.Json.Linq.JObject.Parse(response.Content)("details"), String)
                If details Is Nothing Then
                    Return False
                End If
                message = details
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function
    End Class

    Public Class RestGfxService
        Implements IGfxService

        ''' <summary>
        ''' Relative resource paths on the device; the query strings select the reply encoding,
        ''' which each method parses to match.
        ''' </summary>
        Private Const ResourcesInfoRestPath As String = "engine/resources?encode=text"
        Private Const ResetPersistenceRestPath As String = "engine/persistence/reset"
        Private Const ResetPersistentValueRestPath As String = "engine/persistence/{0}/reset"
        Private Const ConfigurationProcessedRestPath As String = "engine/config-manager?encode=xml"
        Private Const OverridesRestPath As String = "protocols/bacnet/local/objects/clear-values"
        Private Const TestEmailAccountRestPath As String = "engine/email-account/test"
        Private Const StartDebugRestPath As String = "engine/debugger/start"
        Private Const StopDebugRestPath As String = "engine/debugger/stop"
        Private Const InitializeActuatorRestPath As String = "engine/resources/actuator/initialize"
        Private Const PressureSensorZeroCalibrationRestPath As String = "engine/resources/pressure-sensor/do-zero"
        Private Const ReadMultipleResourcesRestPath As String = "engine/resources/read-property-multiple?encode=xml"

        ''' <summary>
        ''' Network object whose services carry every request; set once in the constructor.
        ''' </summary>
        Private m_Owner As Network.Data.INetworkObject

        Public ReadOnly Property Owner As Network.Data.INetworkObject Implements IGfxService.Owner
            Get
                Return m_Owner
            End Get
        End Property

        Public Sub New(owner As Network.Data.INetworkObject)
            m_Owner = owner
            ' If the owner offers no REST communication service, no handler is installed.
            Dim communicationService = Me.Owner.GetService(Of IRestCommunicationService)()

            If communicationService IsNot Nothing Then
                communicationService.RequestErrorHandler = GfxRestRequestErrorHandler.Instance
            End If
        End Sub

        ''' <summary>
        ''' Reads the device's resource list as text, one resource per line, with the tab-separated
        ''' fields type, instance, object type, object name and CRC.
        ''' </summary>
        Public Function GetConfigurableResourceList() As List(Of ResourceInfo) Implements IGfxService.GetConfigurableResourceList
            Dim response As RestSharp.RestResponse(Of List(Of String)) = Me.Owner.GetService(Of IRestCommunicationService)().
                SendGetRequest(Of List(Of String))(ResourcesInfoRestPath, 1UI)
            Dim resourceList = New List(Of ResourceInfo)

            Using reader = New StringReader(response.Content)
                Dim line As String

                Do
                    line = reader.ReadLine()
                    If line IsNot Nothing Then
                        ' For example, AnalogValue, tab, 3, tab, analog-value, tab, Room temp,
                        ' tab, 12345 gives type AnalogValue, number 3 and CRC 12345. Lines without
                        ' that tab structure do not match and are skipped.
                        Dim match As Match = Regex.Match(line, "(?<ResourceType>[^\t]*)?\t\s*(?<ObjectInstance>\d+)?\s*\t\s*(?<ObjectType>[^\t]*)?\t\s*(?<ObjectName>[^\t]*)?\t\s*(?<Crc>\d+)?")

                        If match.Success Then
                            Dim resource = New ResourceInfo()
                            resource.BacnetObjectName = match.Groups("ObjectName").Value.Trim()
                            resource.BacnetObjectType = match.Groups("ObjectType").Value.Trim()
                            ' The instance and CRC groups are optional in the pattern, but these
                            ' conversions need digits, so a matching line without them throws.
                            resource.Crc = CType(match.Groups("Crc").Value.Trim(), UInteger)
                            resource.ResourceNumber = CType(match.Groups("ObjectInstance").Value.Trim(), Int32)
                            ' Assigning ResourceType also clears any cached model type, leaving
                            ' GetObjectType to resolve it later.
                            resource.ResourceType = match.Groups("ResourceType").Value.Trim()
                            resourceList.Add(resource)
                        End If
                    End If
                Loop Until line Is Nothing
            End Using

            Return resourceList
        End Function

        ''' <summary>
        ''' Asks the configuration manager for its state in XML. Reports True only when a Busy child
        ''' of the root element reads true, ignoring case; a missing Busy element means not busy.
        ''' </summary>
        Public Function IsUpdatingConfiguration() As Boolean Implements IGfxService.IsUpdatingConfiguration
            Dim commService = Owner.GetService(Of IRestCommunicationService)()
            Dim getRequest As New GenericGetRequest() With {
                    .ApiVersions = {1UI},
                    .ResourcePath = ConfigurationProcessedRestPath
                }
            Dim response = commService.SendRequest(getRequest)

            Dim xmlDoc As XmlDocument = New XmlDocument()
            ' The reply content must be well-formed XML, otherwise LoadXml throws.
            xmlDoc.LoadXml(response.Content)
            Dim expectedNode = xmlDoc.SelectSingleNode("*/Busy")
            If (expectedNode IsNot Nothing) Then
                Return expectedNode.InnerText.ToLower() = "true"
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Posts with no body; as in the other command methods, the reply is not inspected here.
        ''' </summary>
        Public Sub ResetPersistency() Implements IGfxService.ResetPersistency
            Dim request = New GenericPostRequest() With {
                .ApiVersions = {1UI},
                .ResourcePath = ResetPersistenceRestPath
            }

            Owner.GetService(Of IRestCommunicationService)().SendRequest(request)
        End Sub

        ''' <summary>
        ''' The index is placed in the path unchanged, so 7 gives engine/persistence/7/reset.
        ''' </summary>
        Public Sub ResetPersistentValue(valueIndex As Integer) Implements IGfxService.ResetPersistentValue
            Dim request = New GenericPostRequest() With {
                .ApiVersions = {1UI},
                .ResourcePath = String.Format(ResetPersistentValueRestPath, valueIndex)
            }

            Owner.GetService(Of IRestCommunicationService)().SendRequest(request)
        End Sub

        Public Sub ClearObjectValuesAndOverrides() Implements IGfxService.ClearObjectValuesAndOverrides
            Dim request As New GenericPostRequest() With {
                .ApiVersions = {1UI},
                .ResourcePath = OverridesRestPath
            }

            Owner.GetService(Of IRestCommunicationService)().SendRequest(request)
        End Sub

        ''' <summary>
        ''' Requests a trend log's records as JSON, adding only the query parameters that differ
        ''' from their neutral values. Date.MinValue, Date.MaxValue and Int32.MaxValue mean no
        ''' start, no stop and no limit.
        ''' </summary>
        Public Function GetTrendLogRecords(identifier As ObjectIdentifier, minDate As Date, maxDate As Date, maxRecordCount As Integer, dataOnly As Boolean, descendingOrder As Boolean) As List(Of TrendLogRecord) Implements IGfxService.GetTrendLogRecords

            Dim requestPath As String = "protocols/bacnet/local/objects/"
            requestPath = requestPath & identifier.ObjectType.ToString() + "/"
            requestPath = requestPath & identifier.InstanceId.ToString() + "/trend" + "?encode=json&"

            If minDate > Date.MinValue Then
                ' Dates are written in the round-trip O format.
                requestPath = requestPath & "start=" & minDate.ToString("O") & "&"
            End If

            If maxDate < Date.MaxValue Then
                requestPath = requestPath & "stop=" & maxDate.ToString("O") & "&"
            End If

            If maxRecordCount < Int32.MaxValue Then
                requestPath = requestPath & "limit=" & maxRecordCount.ToString() & "&"
            End If

            If dataOnly Then
                requestPath = requestPath & "dataOnly=true" & "&"
            End If

            If descendingOrder Then
                requestPath = requestPath & "descending=true" & "&"
            End If

            ' Removes the separator left after the last parameter, or the one after encode=json
            ' when none was added. For instance 3 with a limit of 100 in descending order, the
            ' path ends in 3/trend?encode=json&limit=100&descending=true.
            requestPath = requestPath.TrimEnd("&"c)

            Dim service = Me.Owner.GetService(Of IRestCommunicationService)()
            Dim request As New GenericGetRequest() With {
                .ResourcePath = requestPath,
                .ApiVersions = {1UI}
            }

            Dim response As RestSharp.IRestResponse = service.SendRequest(request)

            'deserialize json response
            Dim records As List(Of TrendLogRecord)

            Using reader As IO.TextReader = New StringReader(response.Content)
                Dim serializer As JsonSerializer = JsonSerializer.Create()
                ' Json.NET runs each TrendLogRecord's OnDeserialized callback here, which converts
                ' its timestamp and status flags.
                records = serializer.Deserialize(reader, GetType(List(Of TrendLogRecord)))
            End Using

            Return records
        End Function

        ''' <summary>
        ''' Posts an XML description of the account together with a test message. The sender and
        ''' every recipient field are the account address itself. Subject and body name the device
        ''' by its Path, and the body carries the current local date and time.
        ''' </summary>
        Public Sub TestEmailAccount(account As IPEmailAccountResource) Implements IGfxService.TestEmailAccount
            Dim request As New GenericXmlBodyPostRequest()
            Dim builder As StringBuilder = New StringBuilder()

            ' The writes build Email containing Account and then Message; each WriteEndElement
            ' closes the most recently opened element.
            Using writer As XmlWriter = XmlWriter.Create(builder)
                writer.WriteStartElement("Email")
                writer.WriteStartElement("Account")
                writer.WriteElementString("Hostname", account.Hostname.Value)
                writer.WriteElementString("Port", account.Port.Value.ToString())
                writer.WriteElementString("Encryption", account.Encryption.Value.ToString())
                writer.WriteElementString("UseAuthentication", account.UseAuthentication.Value.ToString())
                writer.WriteElementString("Username", account.Username.Value)
                writer.WriteElementString("Password", account.Password.Value)
                writer.WriteElementString("ConnectionTimeout", account.ConnectionTimeout.Value.ToString())
                writer.WriteEndElement()
                writer.WriteStartElement("Message")
                writer.WriteElementString("From", account.Account.Value)
                writer.WriteElementString("To", account.Account.Value)
                writer.WriteElementString("Cc", account.Account.Value)
                writer.WriteElementString("Bcc", account.Account.Value)
                writer.WriteElementString("Subject", "Test email from device '" & Me.Owner.Path & "'")
                writer.WriteElementString("Body", String.Format("This message has been sent by the device '{0}' on {1} {2}.", Me.Owner.Path, Date.Now.ToLongDateString(), Date.Now.ToLongTimeString()))
                writer.WriteElementString("BodyFormat", "text/plain")
                writer.WriteEndElement()
                writer.WriteEndElement()
            End Using

            request.ApiVersions = {1UI}
            request.ResourcePath = TestEmailAccountRestPath
            request.BodyXml = builder.ToString()
            Owner.GetService(Of IRestCommunicationService)().SendRequest(request)
        End Sub

        ''' <summary>
        ''' Starts the debugger with a fixed resource index of 1. The update rate is written in the
        ''' invariant culture with at least one decimal, so 2 becomes 2.0 and 0.25 stays 0.25.
        ''' </summary>
        Public Sub StartDebug(updateRate As Single) Implements IGfxService.StartDebug
            Dim request As New GenericXmlBodyPostRequest() With {
                .ApiVersions = {1UI},
                .ResourcePath = StartDebugRestPath,
                .BodyXml = "<Debug><ResourceIndex>1</ResourceIndex><UpdateRate>" & updateRate.ToString("0.0######", System.Globalization.CultureInfo.InvariantCulture) & "</UpdateRate></Debug>"
            }

            Owner.GetService(Of IRestCommunicationService)().SendRequest(request)
        End Sub

        ''' <summary>
        ''' Stops the debugger for the same resource index that StartDebug uses.
        ''' </summary>
        Public Sub StopDebug() Implements IGfxService.StopDebug
            Dim request As New GenericXmlBodyPostRequest() With {
                .ApiVersions = {1UI},
                .ResourcePath = StopDebugRestPath,
                .BodyXml = "<Debug><ResourceIndex>1</ResourceIndex></Debug>"
            }

            Owner.GetService(Of IRestCommunicationService)().SendRequest(request)
        End Sub

        Public Sub InitializeActuator() Implements IGfxService.InitializeActuator
            Dim request As New GenericPostRequest() With {
                .ApiVersions = {1UI},
                .ResourcePath = InitializeActuatorRestPath
            }

            Owner.GetService(Of IRestCommunicationService)().SendRequest(request)
        End Sub

        Public Sub PerformPressureSensorZeroCalibration() Implements IGfxService.PerformPressureSensorZeroCalibration
            Dim request As New GenericPostRequest() With {
                .ApiVersions = {1UI},
                .ResourcePath = PressureSensorZeroCalibrationRestPath
            }

            Owner.GetService(Of IRestCommunicationService)().SendRequest(request)
        End Sub

        ''' <summary>
        ''' Reads several values in one request. Each specification becomes a ResourceReference
        ''' element whose property attribute is the memory element's numeric value and whose indices
        ''' are sent one-based. The reply's ResourceReference elements are turned back into
        ''' specifications with zero-based indices.
        ''' </summary>
        Public Function ReadMultipleResourceValues(valuesSpecifications As IEnumerable(Of ResourceValueSpecification)) As List(Of ResourceValue) Implements IGfxService.ReadMultipleResourceValues
            Dim builder As StringBuilder = New StringBuilder()

            Using writer As XmlWriter = XmlWriter.Create(builder)
                writer.WriteStartElement("ResourceReferences")

                For Each v In valuesSpecifications
                    writer.WriteStartElement("ResourceReference")
                    ' CStr on the enum yields its numeric value, which matches the integer parsing
                    ' of the reply below.
                    writer.WriteAttributeString("property", CStr(v.ValueType))
                    ' Specifications are zero-based, so resource 0 and module 2 are sent as 1 and
                    ' 3.
                    writer.WriteAttributeString("resourceIndex", v.ResourceIndex + 1)
                    writer.WriteAttributeString("moduleIndex", v.ModuleIndex + 1)
                    writer.WriteEndElement()
                Next

                writer.WriteEndElement()
            End Using

            Dim request = New GenericXmlBodyPostRequest() With {
                .ApiVersions = {1UI},
                .ResourcePath = ReadMultipleResourcesRestPath,
                .BodyXml = builder.ToString()
            }

            Dim response = Owner.GetService(Of IRestCommunicationService)().SendRequest(request)

            Dim responseDoc As XmlDocument = New XmlDocument()
            responseDoc.LoadXml(response.Content)
            Dim resultNodes = responseDoc.SelectNodes("*/ResourceReference")
            Dim resultValues As List(Of ResourceValue) = New List(Of ResourceValue)()

            ' Results follow the reply nodes in document order and are not matched back to the
            ' requested specifications.
            For Each resultNode As XmlNode In resultNodes
                ' Missing attributes default to -1. A node without property is skipped, while a
                ' missing index becomes -2 after the subtraction below.
                Dim valueType As Integer = CInt([Shared].Xml.XmlTools.GetAttributeValue("property", resultNode, "-1"))
                Dim resourceIndex As Integer = CInt([Shared].Xml.XmlTools.GetAttributeValue("resourceIndex", resultNode, "-1"))
                Dim moduleIndex As Integer = CInt([Shared].Xml.XmlTools.GetAttributeValue("moduleIndex", resultNode, "-1"))
                Dim value As String = resultNode.InnerText

                If valueType <> -1 Then
                    resultValues.Add(New ResourceValue(New ResourceValueSpecification(resourceIndex - 1, moduleIndex - 1, CType(valueType, Compilation.IP.IPMemoryElement)), value))
                End If
            Next

            Return resultValues
        End Function

    End Class
End Namespace
