' Loads the DALI control gears of one light-and-sunblind module from a device over REST into a
' collection keyed by gear key. IP2DaliControlGearInfoCollection.ReadFromDevice GETs the
' control-gears path, parses the body and passes it to ObjectJsonHelper. The collection's reader
' walks each child property, reads its value into a new IP2DaliControlGearInfo through that
' class's own reader, and replaces any existing entry with the same key. The gear reader collects
' one message per missing field and throws one ArgumentException. The collection reader swallows
' that exception, so a malformed gear is skipped. A separate attribute provider maps discovery
' request parameters to their JSON names.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Net
Imports System.Text
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Utils
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Network.Data.Rest.Services
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq
Imports NLog

Namespace Configuration.IP2

    <ObjectJsonReader(GetType(IP2DaliControlGearInfoCollectionJsonReader))>
    Public Class IP2DaliControlGearInfoCollection
        Inherits PowerList(Of IP2DaliControlGearInfo)
        Implements IReadableObject


#Region "Rest Paths"

        ''' <summary>
        ''' "{moduleId}" is replaced with the module number before the GET is sent.
        ''' </summary>
        Private Const DiscoverAllModuleControlGearsRestPath = "services/subnet/devices/light-sunblind/modules/{moduleId}/control-gears"

#End Region

#Region "Backing Fields"

        Private _Logger As Logger = LogManager.GetLogger("Model.Discovery.IP2")

#End Region

        Public ReadOnly Property Logger As Logger
            Get
                Return _Logger
            End Get
        End Property


        Public Sub ReadFromDevice(device As IDevice, moduleId As Integer)
            ' Starts as an empty object so a 404, which is only logged below, still reaches
            ' ReadFromJToken. Reading the empty object adds no gears.
            Dim node As JContainer = DirectCast(JToken.Parse("{}"), JContainer)

            Try
                Dim restService As IRestCommunicationService = device.GetService(Of IRestCommunicationService)()
                Dim requestUri As String = DiscoverAllModuleControlGearsRestPath.Replace("{moduleId}", moduleId.ToString())
                Dim restResponse As RestSharp.IRestResponse = restService.SendGetRequest(Of List(Of String))(requestUri, 2UI)

                ' An empty body returns before any reading and leaves the collection unchanged.
                If String.IsNullOrEmpty(restResponse.Content) Then
                    Return
                End If

                node = DirectCast(JToken.Parse(restResponse.Content), JContainer)
            Catch e As RestRequestException
                Dim ex As String
                ' Unlike the module info reader, these branches wrap e.InnerException and not the
                ' RestRequestException. The status code survives only in the message text.
                Select Case e.Response.StatusCode
                    ' "Not found" means the module has no gears. Nothing is thrown, and execution
                    ' continues with the empty node.
                    Case HttpStatusCode.NotFound
                        ex = $"No DALI control gears found for module {moduleId.ToString()} on {device.Name}"
                        Logger.Debug(ex, e.InnerException)
                    Case HttpStatusCode.InternalServerError
                        ex = $"Internal server error reading DALI control gears for {moduleId.ToString()} on {device.Name}"
                        Logger.Debug(ex, e.InnerException)
                        Throw New Exception(ex, e.InnerException)
                    Case Else
                        ex = $"Unexpected error reading DALI control gears for {moduleId.ToString()} on {device.Name} (status code = {e.Response.StatusCode})"
                        Logger.Debug(ex, e.InnerException)
                        Throw New Exception(ex, e.InnerException)
                End Select
            Catch e As Exception
                ' Also catches JSON parse errors and a body that is not a container.
                Dim ex As String = $"Unknown error reading DALI control gears for {moduleId.ToString()} on {device.Name}"
                Logger.Debug(ex, e)
                Throw New Exception(ex, e)
            End Try

            ObjectJsonHelper.ReadFromJToken(Me, node)
        End Sub

        Private Function IsAlreadyInCollection(controlGearInfo As IP2DaliControlGearInfo) As Boolean
            Return FindControlGearInfo(controlGearInfo.Key) IsNot Nothing
        End Function

        Public Function FindControlGearInfo(key As String) As IP2DaliControlGearInfo
            ' Keys are compared case-insensitively, so "LG1" finds an entry keyed "lg1". Returns
            ' the first match, or Nothing if there is none.
            Return Me.FirstOrDefault(Function(anyInfo) String.Equals(anyInfo.Key, key, StringComparison.InvariantCultureIgnoreCase))
        End Function

        ''' <summary>
        ''' Returns False for a gear whose key already exists, ignoring case. Any other gear is left
        ''' to the base class's decision.
        ''' </summary>
        Protected Overrides Function OnInserting(index As Integer, value As IP2DaliControlGearInfo) As Boolean
            If IsAlreadyInCollection(value) Then
                Return False
            End If

            Return MyBase.OnInserting(index, value)
        End Function
    End Class

    Public Class IP2DaliControlGearInfoCollectionJsonReader
        Inherits GenericJsonReader(Of IP2DaliControlGearInfoCollection)


        Protected Overrides Sub InternalReadFromJToken(node As JToken, inContainerNode As Boolean)
            Dim typedNode As JContainer = DirectCast(node, JContainer)

            BeginReadFromJToken(typedNode)

            Try
                ReadCollectionFromJObject(typedNode)
            Finally
                EndReadFromJToken(typedNode)
            End Try
        End Sub

        Protected Overridable Sub BeginReadFromJToken(rootNode As JToken)
        End Sub

        Protected Overridable Sub EndReadFromJToken(rootNode As JToken)
            ' Nothing
        End Sub

        Private Sub ReadCollectionFromJObject(node As JContainer)
            If node Is Nothing Then
                ObjectToRead.Logger.Debug($"Failed to read {ObjectToRead.GetType().Name} from JContainer ({NameOf(node)} is nothing)")
                Return
            End If

            ' Each child of a JSON object is a JProperty whose value is one gear. If a child is
            ' not a JProperty, or its value is not a container, the TryCast gives Nothing or the
            ' DirectCast fails, and the Catch below skips that gear.
            For Each children As JContainer In node.Children(Of JContainer)()
                Dim gearInfo As IP2DaliControlGearInfo = New IP2DaliControlGearInfo()

                Try
                    ObjectJsonHelper.ReadFromJToken(gearInfo, DirectCast(TryCast(children, JProperty).Value, JContainer))
                    ' The existing entry must go first because OnInserting rejects a duplicate
                    ' key. For example, "lg1" already present and "LG1" read again leaves only the
                    ' new "LG1" object.
                    Dim item = ObjectToRead.FindControlGearInfo(gearInfo.Key)
                    If item IsNot Nothing Then
                        ObjectToRead.Remove(item)
                    End If

                    ObjectToRead.Add(gearInfo)
                Catch ex As Exception
                    ' Object not added to collection
                End Try
            Next children
        End Sub
    End Class

    <ObjectJsonReader(GetType(IP2DaliControlGearInfoJsonReader))>
    Public Class IP2DaliControlGearInfo
        Implements IReadableObject

#Region "Rest Paths"

#End Region

#Region "Backing Fields"

        Private _Logger As Logger = LogManager.GetLogger("Model.Discovery.IP2")
        Private _Key As String = String.Empty
        Private _Name As String = String.Empty
        Private _Description As String = String.Empty
        Private _GlobalTradeItemNumber As String = String.Empty
        Private _IdentificationNumber As String = String.Empty
        Private _LightPort As String = String.Empty
        ''' <summary>
        ''' Holds the comma-joined "part" values built by ReadPartsFromJObject. It stays empty when
        ''' the parts array yields none.
        ''' </summary>
        Private _Parts As String = String.Empty

#End Region

#Region "Properties"

        ''' <summary>
        '''     Gets or sets the control gear key configured by the user.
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
        '''     Gets or sets the dali module name.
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
        '''     Gets or sets the dali control gear description.
        ''' </summary>
        ''' <value>The description.</value>
        Public Property Description As String
            Get
                Return _Description
            End Get
            Set(value As String)
                _Description = value
            End Set
        End Property

        ''' <summary>
        '''    Gets or sets the light port.
        ''' </summary>
        ''' <value>The light port.</value>
        Public Property LightPort As String
            Get
                Return _LightPort
            End Get
            Set(value As String)
                ' Stored in upper case, so "a1" becomes "A1". This applies to values read from
                ' JSON as well, because they are written through this setter.
                _LightPort = value.ToUpper()
            End Set
        End Property
        ''' <summary>
        '''     Gets or sets the control gear global trade item number.
        ''' </summary>
        ''' <value>The global trade item number.</value>
        Public Property GlobalTradeItemNumber As String
            Get
                Return _GlobalTradeItemNumber
            End Get
            Set(value As String)
                _GlobalTradeItemNumber = value
            End Set
        End Property


        ''' <summary>
        '''     Gets or sets the control gear serial number.
        ''' </summary>
        ''' <value>The serial number.</value>
        Public Property IdentificationNumber As String
            Get
                Return _IdentificationNumber
            End Get

            Set(value As String)
                _IdentificationNumber = value
            End Set
        End Property
        ''' <summary>
        '''     Gets or sets the dali multiple parts comma separated.
        ''' </summary>
        ''' <value>The parts.</value>
        Public Property Parts As String
            Get
                Return _Parts
            End Get
            Set(value As String)
                _Parts = value
            End Set
        End Property

#End Region

        Public ReadOnly Property Logger As Logger
            Get
                Return _Logger
            End Get
        End Property
    End Class

    Public Class IP2DaliControlGearInfoJsonReader
        Inherits GenericJsonReader(Of IP2DaliControlGearInfo)

        ''' <summary>
        ''' Cleared at the start of each ReadPropertiesFromJObject, so errors never carry over from
        ''' one gear to the next.
        ''' </summary>
        Private m_ErrorMessages As StringBuilder = New StringBuilder()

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
            ReadLightPortFromJObject(node)
            ReadDescriptionFromJObject(node)
            ReadGlobalTradeItemNumberFromJObject(node)
            ReadIdentificationNumberFromJObject(node)
            ReadPartsFromJObject(node)
            ' Every field reader runs first, so one exception lists all missing fields. The
            ' collection reader catches it and drops the gear.
            If m_ErrorMessages.Length > 0 Then Throw New ArgumentException(m_ErrorMessages.ToString())
        End Sub

        ''' <summary>
        ''' A present but empty value is neither an error nor a change. The ByRef property gets its
        ''' value back through its setter when the method returns.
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

        Private Sub ReadLightPortFromJObject(node As JContainer)
            ' Reads light-port directly rather than through ReadStringPropertyFromJObject, so a
            ' missing light-port adds no error. Because the property is passed ByRef, its setter
            ' runs on copy-back and upper-cases the value.
            JsonTools.ReadIfAvailable(DirectCast(node, JToken), "light-port", ObjectToRead.LightPort)
        End Sub
        Private Sub ReadDescriptionFromJObject(node As JContainer)
            ReadStringPropertyFromJObject(node, "description", ObjectToRead.Description)
        End Sub

        Private Sub ReadGlobalTradeItemNumberFromJObject(node As JContainer)
            ReadStringPropertyFromJObject(node, "gtin", ObjectToRead.GlobalTradeItemNumber)
        End Sub

        Private Sub ReadIdentificationNumberFromJObject(node As JContainer)
            ReadStringPropertyFromJObject(node, "identification-number", ObjectToRead.IdentificationNumber)
        End Sub

        ''' <summary>
        ''' Expects "parts" to be an array of objects, each with a "part" string, and joins them
        ''' with commas. For example, [{"part":"A"},{"part":""},{"part":"B"}] gives "A,B".
        ''' </summary>
        Private Sub ReadPartsFromJObject(node As JContainer)
            Const path = "parts"
            Dim parts As String = String.Empty
            Dim partsList As JArray = Nothing
            Dim errorMessage As String = String.Empty
            If JsonTools.ReadIfAvailable(DirectCast(node, JToken), path, partsList) Then

                Const subPath = "part"
                Dim part As String = String.Empty
                For Each p As JToken In partsList
                    If JsonTools.ReadIfAvailable(p, subPath, part) AndAlso Not String.IsNullOrEmpty(part) Then
                        parts = $"{parts}{If(String.IsNullOrEmpty(parts), String.Empty, ",")}{part}"
                    End If
                Next

                ' An empty array, or one with no usable "part" values, leaves Parts unchanged and
                ' is not an error. Only a missing "parts" key is recorded.
                If Not String.IsNullOrEmpty(parts) Then ObjectToRead.Parts = parts

                Return
            End If

            errorMessage = $"{path} value is missing."
            If Not String.IsNullOrEmpty(errorMessage) Then
                ObjectToRead.Logger.Debug(errorMessage)
                m_ErrorMessages.AppendLine(errorMessage)
            End If
        End Sub
    End Class

    Partial Public Class IP2DaliControlGearDiscoveryRequestParametersJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2DaliControlGearDiscoveryRequestParameters).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Applies the base attributes first. It then hides Name from JSON and renames ModuleId to
        ''' "module" and DiscoverType to "discover-type".
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim parameters As IP2DaliControlGearDiscoveryRequestParameters = TryCast(container, IP2DaliControlGearDiscoveryRequestParameters)
            If parameters IsNot Nothing Then
                propertyAttributes.AddAttribute(parameters.Name, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(parameters.ModuleId, New JsonPropertyNameAttribute("module"))
                propertyAttributes.AddAttribute(parameters.DiscoverType, New JsonPropertyNameAttribute("discover-type"))
            End If
        End Sub
    End Class
End Namespace
