' Fetches one light-and-sunblind module's description from a device over REST and fills a model
' object from the returned JSON. GetModuleInfoFromDevice creates an
' IP2LightAndSunblindDeviceModuleInfo and calls its ReadFromDevice. ReadFromDevice puts the module
' id into the request path, sends a GET, parses the body into a JContainer and passes it to
' ObjectJsonHelper.ReadFromJToken. The info class's ObjectJsonReader attribute names
' IP2LightAndSunblindDeviceModuleInfoJsonReader as its reader. That reader checks key, name and
' configured module type, records a message for each missing or unsupported value, and then throws
' one ArgumentException that lists all of them.
Imports System.Net
Imports System.Text
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports Braretix.Network.Data.Rest.Services
Imports Newtonsoft.Json.Linq
Imports NLog
Imports Braretix.Shared.Collections

Namespace Configuration.IP2
    Public NotInheritable Class IP2LightAndSunblindDeviceModuleHelper
        Public Shared Function GetModuleInfoFromDevice(device As IDevice, moduleId As Integer) As IP2LightAndSunblindDeviceModuleInfo
            Dim moduleInfo As IP2LightAndSunblindDeviceModuleInfo = New IP2LightAndSunblindDeviceModuleInfo()

            Try
                ' When ReadFromDevice gets a 404, it throws a new Exception that wraps the
                ' original RestRequestException. The filter below therefore tests InnerException
                ' and not the caught exception itself.
                moduleInfo.ReadFromDevice(device, moduleId)
            Catch e As Exception When TypeOf e.InnerException Is RestRequestException AndAlso DirectCast(e.InnerException, RestRequestException).Response.StatusCode = HttpStatusCode.NotFound
                ' A module that is not on the device is reported as Nothing rather than as an
                ' error.
                Return Nothing
            Catch e As Exception
                ' Every other failure is rethrown unchanged, with its stack trace kept.
                Throw
            End Try

            ' An empty response body makes ReadFromDevice return early, so the caller still gets
            ' an object with default values: Key and Name empty and ModuleIdentifier -1.
            Return moduleInfo
        End Function
    End Class

    Public Class IP2LightAndSunblindDeviceModuleInfoJsonReader
        Inherits GenericJsonReader(Of IP2LightAndSunblindDeviceModuleInfo)

        ''' <summary>
        ''' Holds the messages for one read. ReadPropertiesFromJObject clears it first, so messages
        ''' from an earlier object read by the same reader never carry over.
        ''' </summary>
        Private m_ErrorMessages As StringBuilder = New StringBuilder()

        ''' <summary>
        ''' The DirectCast throws before the Begin hook runs if the token is not a container. The
        ''' End hook sits in Finally, so it runs even when validation throws.
        ''' </summary>
        Protected Overrides Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)
            Dim typedNode As JContainer = DirectCast(node, JContainer)

            BeginReadFromJToken(typedNode)

            Try
                ReadPropertiesFromJObject(typedNode)
            Finally
                EndReadFromJToken(typedNode)
            End Try
        End Sub

        Protected Overridable Sub BeginReadFromJToken(rootNode As JToken)
            ' Nothing
        End Sub

        Protected Overridable Sub EndReadFromJToken(rootNode As JToken)
            ' Nothing
        End Sub

        Protected Overridable Sub ReadPropertiesFromJObject(node As JContainer)
            If node Is Nothing Then
                ObjectToRead.Logger.Debug($"Failed to read {ObjectToRead.GetType().Name} from JContainer ({NameOf(node)} is nothing)")
                Return
            End If

            m_ErrorMessages.Clear()
            ReadKeyFromJObject(node)
            ReadNameFromJObject(node)
            ReadModuleIdentifierFromJObject(node)
            ' All three readers run before this check, so one exception reports every problem. For
            ' example, a node missing both key and name gives two lines: "key value is missing."
            ' and "name value is missing."
            If m_ErrorMessages.Length > 0 Then Throw New ArgumentException(m_ErrorMessages.ToString())
        End Sub

        ''' <summary>
        ''' The target property is passed ByRef, so VB copies the final value back through its
        ''' setter. A value that is present but empty counts as found: it is not an error and leaves
        ''' the property at its previous value.
        ''' </summary>
        Private Sub ReadStringPropertyFromJObject(node As JContainer, path As String, ByRef prop As String)
            Dim propValue = String.Empty
            Dim errorMessage As String = String.Empty
            If JsonTools.ReadIfAvailable(DirectCast(node, JToken), path, propValue) Then
                If Not String.IsNullOrEmpty(propValue) Then prop = propValue
                Return
            End If

            errorMessage = $"{path} value is missing."
            If Not String.IsNullOrEmpty(errorMessage) Then
                ObjectToRead.Logger.Debug(errorMessage)
                m_ErrorMessages.AppendLine(errorMessage)
            End If
        End Sub


        Private Sub ReadKeyFromJObject(node As JContainer)
            ReadStringPropertyFromJObject(node, "key", ObjectToRead.Key)
        End Sub

        Private Sub ReadNameFromJObject(node As JContainer)
            ReadStringPropertyFromJObject(node, "name", ObjectToRead.Name)
        End Sub

        Private Sub ReadModuleIdentifierFromJObject(node As JContainer)
            Dim propertyPath As String = "configured-module-type"
            Dim moduleTypeStr As String = String.Empty
            Dim errorMessage As String = String.Empty
            If JsonTools.ReadIfAvailable(DirectCast(node, JToken), propertyPath, moduleTypeStr) Then
                ' Compares the JSON string case-insensitively with each known ModuleType and keeps
                ' the first match. It stores that entry's integer Identifier, not the string. An
                ' unknown value such as "X" records "configured-module-type 'X' is not supported."
                Dim moduleType As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.LightAndSunblindModules.FirstOrDefault(Function(m) String.Equals(m.ModuleType, moduleTypeStr, StringComparison.InvariantCultureIgnoreCase))
                If moduleType IsNot Nothing Then
                    ObjectToRead.ModuleIdentifier = moduleType.Identifier
                    Return
                Else
                    errorMessage = $"{propertyPath} '{moduleTypeStr}' is not supported."
                End If
            Else
                errorMessage = $"{propertyPath} value is missing."
            End If

            If Not String.IsNullOrEmpty(errorMessage) Then
                ObjectToRead.Logger.Debug(errorMessage)
                m_ErrorMessages.AppendLine(errorMessage)
            End If
        End Sub

    End Class


    <ObjectJsonReader(GetType(IP2LightAndSunblindDeviceModuleInfoJsonReader))>
    Public Class IP2LightAndSunblindDeviceModuleInfo
        Implements IReadableObject

#Region "Rest Paths"
        ''' <summary>
        ''' ReadFromDevice replaces "{moduleId}" with the number, so moduleId 3 requests
        ''' services/subnet/devices/light-sunblind/modules/3.
        ''' </summary>
        Private Const LightAndSunblindModuleRestPath As String = "services/subnet/devices/light-sunblind/modules/{moduleId}"
#End Region

#Region "Backing Fields"
        Private _Key As String = String.Empty
        Private _Name As String = String.Empty
        ''' <summary>
        ''' Stays at -1 unless a read finds a supported configured-module-type.
        ''' </summary>
        Private _ModuleIdentifier As Integer = -1
        Private _Logger As Logger = LogManager.GetLogger("Model.Discovery.IP2")
#End Region
#Region "Properties"

        ''' <summary>
        '''     The value of the DALI control key.
        ''' </summary>
        ''' <value>The key.</value>
        Public Property Key As String
            Get
                Return _Key
            End Get
            Set(value As String)
                _Key = value
            End Set
        End Property

        ''' <summary>
        '''     The value of the module name.
        ''' </summary>
        ''' <value>The name.</value>
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        ''' <summary>
        ''' the value of DALI module identifier
        ''' </summary>
        ''' <value>The configured module type.</value>
        Public Property ModuleIdentifier As Integer
            Get
                Return _ModuleIdentifier
            End Get
            Set(value As Integer)
                _ModuleIdentifier = value

            End Set
        End Property

#End Region
        Public ReadOnly Property Logger As Logger
            Get
                Return _Logger
            End Get
        End Property

        Public Sub ReadFromDevice(device As IDevice, moduleId As Integer)
            Dim node As JContainer
            Try

                Dim restService As IRestCommunicationService = device.GetService(Of IRestCommunicationService)()
                Dim requestUri As String = LightAndSunblindModuleRestPath.Replace("{moduleId}", moduleId.ToString())
                ' The response is requested with a list type argument, but only its raw Content is
                ' used below.
                Dim restResponse As RestSharp.IRestResponse = restService.SendGetRequest(Of List(Of String))(requestUri, 2UI)


                ' An empty body is not an error. The method returns without reading, and the
                ' properties keep their current values.
                If String.IsNullOrEmpty(restResponse.Content) Then
                    Return
                End If

                ' A parse failure, or a body that is a plain JSON value rather than an object or
                ' array, lands in the general Catch below and is wrapped.
                node = DirectCast(JToken.Parse(restResponse.Content), JContainer)
            Catch e As RestRequestException
                Dim ex As String
                ' Both branches keep the RestRequestException as the inner exception.
                ' GetModuleInfoFromDevice relies on that to read the status code.
                If e.Response.StatusCode = HttpStatusCode.NotFound Then
                    ex = $"No light and sunblind module found for module {moduleId.ToString()} on {device.Name}"
                    Logger.Debug(ex, e)
                    Throw New Exception(ex, e)
                Else
                    ex = $"Unexpected error occurs while reading light and sunblind module for module {moduleId.ToString()} on {device.Name} (status code = {e.Response.StatusCode})"
                    Logger.Debug(ex, e)
                    Throw New Exception(ex, e)
                End If
            Catch e As Exception
                Dim ex As String = $"Unknown error occurs while reading light and sunblind module for module {moduleId.ToString()} on {device.Name}"
                Logger.Debug(ex, e)
                Throw New Exception(ex, e)
            End Try
            ' This call is outside the Try, so an ArgumentException from the reader's validation
            ' is not wrapped by the handlers above.
            ObjectJsonHelper.ReadFromJToken(Me, node)
        End Sub
    End Class

End Namespace
