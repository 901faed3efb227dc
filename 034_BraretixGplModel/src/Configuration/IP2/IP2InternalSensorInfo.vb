' Loads the internal sensor definitions for IP2 devices from an embedded XML resource and turns
' each sensor into a display format for a project port. IP2InternalSensorsManager reads the
' resource once in its shared constructor and passes the document element to two collection
' readers, one of which walks each Sensor node with IP2InternalSensorInfoXmlReader. That reader
' fills one IP2ReadableInternalSensorInfo in a fixed order, because later attributes are checked
' against the DataType, EnumKey and EnumName read before them. The loaded collections are shared
' through static properties and queried by id, key or name. GetPortFormat then maps a sensor's
' data type to a unit, boolean-text or enumeration format, and may add a new enumeration to the
' project along the way.
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Network.Data.Units
Imports System.ComponentModel
Imports System.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
    ''' <summary>
    ''' Ties this type to IP2InternalSensorInfoXmlReader, the reader that fills it from a single
    ''' Sensor node.
    ''' </summary>
    <ObjectXmlReader(GetType(IP2InternalSensorInfoXmlReader))>
    Public Class IP2ReadableInternalSensorInfo
        Implements IIP2InternalSensorInfo
        Implements IReadableObject
        Implements ICloneable

        Public Property Id As Integer Implements IIP2InternalSensorInfo.Id
        Public Property Key As String Implements IIP2InternalSensorInfo.Key
        Public Property Name As String Implements IIP2InternalSensorInfo.Name
        ''' <summary>
        ''' With these defaults, a numeric sensor that never gets a unit yields no port format for
        ''' either measurement system.
        ''' </summary>
        Public Property DataType As IP2InternalSensorDataType = IP2InternalSensorDataType.Numeric Implements IIP2InternalSensorInfo.DataType
        Public Property SiUnit As EngineeringUnits = EngineeringUnits.NoUnits Implements IIP2InternalSensorInfo.SiUnit
        Public Property UsUnit As EngineeringUnits = EngineeringUnits.NoUnits Implements IIP2InternalSensorInfo.UsUnit
        Public Property EnumKey As String Implements IIP2InternalSensorInfo.EnumKey
        Public Property EnumName As String Implements IIP2InternalSensorInfo.EnumName
        ''' <summary>
        ''' For Boolean sensors only keys 0 (false) and 1 (true) are used; for enumerations any
        ''' integer value may be a key.
        ''' </summary>
        Public Property StateTexts As New Dictionary(Of Integer, String) Implements IIP2InternalSensorInfo.StateTexts
        ''' <summary>
        ''' The XML reader never sets this, so every sensor loaded from XML keeps True.
        ''' </summary>
        Public Property DefaultVisible As Boolean = True Implements IIP2InternalSensorInfo.DefaultVisible

        Public Sub New()
        End Sub

        ''' <summary>
        ''' StateTexts is copied into a new dictionary so editing a clone's texts leaves the source
        ''' untouched; all other members are values or strings.
        ''' </summary>
        Public Sub New(other As IP2ReadableInternalSensorInfo)
            Id = other.Id
            Key = other.Key
            Name = other.Name
            DataType = other.DataType
            SiUnit = other.SiUnit
            UsUnit = other.UsUnit
            EnumKey = other.EnumKey
            EnumName = other.EnumName
            StateTexts = New Dictionary(Of Integer, String)(other.StateTexts)
            DefaultVisible = other.DefaultVisible
        End Sub

        ''' <summary>
        ''' Returns Nothing when project is Nothing, when a numeric sensor has NoUnits for the
        ''' project's measurement system, or when no enumeration is found or built. For example, a
        ''' Numeric sensor with SiUnit set and UsUnit NoUnits gives Nothing in a US project but an
        ''' EngineeringUnitsFormat in any other project.
        ''' </summary>
        Public Function GetPortFormat(project As Project) As Shapes.Blocks.PortFormat Implements IIP2InternalSensorInfo.GetPortFormat
            If project Is Nothing Then Return Nothing

            Select Case DataType
                Case IP2InternalSensorDataType.Numeric
                    Select Case project?.MeasurementSystem
                        Case Braretix.Network.Data.MeasurementSystem.US
                            If UsUnit = EngineeringUnits.NoUnits Then
                                Return Nothing
                            End If
                            Return New Shapes.Blocks.EngineeringUnitsFormat(UsUnit)
                        ' Every measurement system other than US uses the SI unit.
                        Case Else
                            If SiUnit = EngineeringUnits.NoUnits Then
                                Return Nothing
                            End If
                            Return New Shapes.Blocks.EngineeringUnitsFormat(SiUnit)
                    End Select
                Case IP2InternalSensorDataType.Boolean
                    Dim trueText = String.Empty
                    Dim falseText = String.Empty
                    GetTrueAndFalseTexts(trueText, falseText)
                    Return New Shapes.Blocks.BooleanFormat(trueText, falseText)
                Case IP2InternalSensorDataType.Enumeration
                    ' This call may register a new enumeration in project.CustomEnumerations, so
                    ' asking for a format can change the project.
                    Dim e = GetEnumeration(project)
                    If e IsNot Nothing Then
                        Return New Shapes.Blocks.EnumFormat(e.ManagerKey, e.Key)
                    End If
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Starts from "Active"/"Inactive" and overrides them only when StateTexts has exactly two
        ''' entries. Key 0 gives the false text and key 1 the true text, each only if present and
        ''' non-empty. {0:"Off",1:"On"} gives false "Off" and true "On"; {0:"Off",2:"On"} also has
        ''' two entries, but key 1 is missing, so the true text stays "Active".
        ''' </summary>
        Private Sub GetTrueAndFalseTexts(ByRef trueText As String, ByRef falseText As String)
            falseText = "Inactive"
            trueText = "Active"
            If StateTexts.Count = 2 Then
                Dim curActive = String.Empty
                ' curActive holds the text for key 0, which becomes the false text.
                StateTexts.TryGetValue(0, curActive)
                If Not String.IsNullOrEmpty(curActive) Then
                    falseText = curActive
                End If
                Dim curInactive = String.Empty
                StateTexts.TryGetValue(1, curInactive)
                If Not String.IsNullOrEmpty(curInactive) Then
                    trueText = curInactive
                End If
            End If
        End Sub

        ''' <summary>
        ''' A non-empty EnumKey takes precedence and is only looked up, never created, so the result
        ''' can be Nothing. Without a key, EnumName must be non-empty and StateTexts must hold at
        ''' least one entry; otherwise the method returns Nothing.
        ''' </summary>
        Private Function GetEnumeration(project As Project) As CustomEnumerations.Enumeration
            'First check if we have an exisiting enumeration definition
            If Not String.IsNullOrEmpty(EnumKey) Then
                Dim result = CustomEnumerations.EnumerationHelper.GetEnumeration(project, EnumKey)
                Return result
            ElseIf Not String.IsNullOrEmpty(EnumName) AndAlso StateTexts.Count Then
                'Otherwise try to get an existing enumeration from the project or create a new one
                Dim members As New List(Of CustomEnumerations.EnumMemberLookupInfo)
                ' Each state value/text pair becomes one lookup member, in the dictionary's
                ' enumeration order.
                For Each stateText In StateTexts
                    members.Add(New CustomEnumerations.EnumMemberLookupInfo With {.NumericValue = stateText.Key, .TextValue = stateText.Value})
                Next
                'Try to get an enumeration with the same texts/values
                Dim existingEnum = CustomEnumerations.EnumerationHelper.GetEnumeration(project, {"CE"}, members, True)
                ' A matching enumeration is returned as is; only when there is no match is a new
                ' one built from EnumName and the state texts.
                If existingEnum Is Nothing Then
                    'Otherwise create a new one
                    Dim newEnum As New CustomEnumerations.Enumeration() With {
                        .Name = EnumName,
                        .Key = project.CustomEnumerations.GenerateEnumerationKey()
                    }
                    For Each member In members
                        newEnum.Members.Add(New CustomEnumerations.FixedValueEnumerationMember(member.TextValue, member.NumericValue.Value))
                    Next
                    ' The new enumeration is added to the project's list before it is returned, so
                    ' the project owns it from then on.
                    project.CustomEnumerations.Enumerations.Add(newEnum)
                    Return newEnum
                End If
                Return existingEnum
            End If
            Return Nothing
        End Function

        Public Function Clone() As Object _
            Implements ICloneable.Clone
            Return New IP2ReadableInternalSensorInfo(Me)
        End Function
    End Class

    ''' <summary>
    ''' Holds interface references, so any IIP2InternalSensorInfo can be added, although the XML
    ''' reader only adds IP2ReadableInternalSensorInfo instances.
    ''' </summary>
    <ObjectXmlReader(GetType(IP2InternalSensorInfoCollectionXmlReader))>
    Public Class IP2InternalSensorInfoCollection
        Inherits List(Of IIP2InternalSensorInfo)
        Implements IReadableObject

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies references only; the sensors themselves are shared with the source sequence.
        ''' </summary>
        Public Sub New(sensors As IEnumerable(Of IIP2InternalSensorInfo))
            For Each s As IIP2InternalSensorInfo In sensors
                Add(s)
            Next s
        End Sub

        ''' <summary>
        ''' Uniqueness of ids is not enforced here, so the first match wins and no match gives
        ''' Nothing.
        ''' </summary>
        Public Function GetSensorFromId(id As Integer) As IIP2InternalSensorInfo
            Return FirstOrDefault(Function(s) s.Id = id)
        End Function

        ''' <summary>
        ''' Matching ignores case, so "Temp" finds a sensor keyed "TEMP".
        ''' </summary>
        Public Function GetSensorFromKey(key As String) As IIP2InternalSensorInfo
            Return FirstOrDefault(Function(s) String.Equals(s.Key, key, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetSensorFromName(name As String) As IIP2InternalSensorInfo
            Return FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetSensorsFromIds(ids As IEnumerable(Of Integer)) As IP2InternalSensorInfoCollection
            ' Results keep this collection's order, not the order of ids, and ids with no matching
            ' sensor are simply skipped.
            Return New IP2InternalSensorInfoCollection(Where(Function(s) ids.Contains(s.Id)))
        End Function

        Public Function GetSensorsFromKeys(keys As IEnumerable(Of String)) As IP2InternalSensorInfoCollection
            ' Matching goes through keys.Contains, so for arrays and lists it is case-sensitive,
            ' unlike GetSensorFromKey.
            Return New IP2InternalSensorInfoCollection(Where(Function(i) keys.Contains(i.Key)))
        End Function

        Public Function GetSensorsFromNames(names As IEnumerable(Of String)) As IP2InternalSensorInfoCollection
            Return New IP2InternalSensorInfoCollection(Where(Function(i) names.Contains(i.Name)))
        End Function

    End Class

    Public Class IP2InternalSensorInfoCollectionXmlReader
        Inherits GenericXmlReader(Of IP2InternalSensorInfoCollection)

        ''' <summary>
        ''' With inContainerNode True, node is the parent and must have a Sensors child; otherwise
        ''' node itself is treated as the Sensors element. Sensors are added as they are read, so an
        ''' exception on one Sensor node leaves the earlier ones already in the collection.
        ''' </summary>
        Protected Overrides Sub InternalReadFromXmlNode(node As XmlNode, inContainerNode As Boolean)
            Dim sensorsNode = node
            If inContainerNode Then
                'Get inner node
                sensorsNode = node.SelectSingleNode("Sensors")
                If sensorsNode Is Nothing Then
                    Throw New System.ArgumentException("The given Xml node doesn't contain a Sensors node.")
                End If
            End If
            ' The relative path selects only direct Sensor children of the Sensors element.
            For Each sensorNode As XmlNode In sensorsNode.SelectNodes("Sensor")
                Dim internalSensor As New IP2ReadableInternalSensorInfo()
                ObjectXmlHelper.ReadFromXmlNode(internalSensor, sensorNode)
                ObjectToRead.Add(internalSensor)
            Next
        End Sub
    End Class

    Public Class IP2InternalSensorInfoXmlReader
        Inherits GenericXmlReader(Of IP2ReadableInternalSensorInfo)

        ''' <summary>
        ''' The order matters: the unit, enum and state-text readers branch on the DataType already
        ''' stored, and the state-text check also relies on EnumKey and EnumName.
        ''' </summary>
        Protected Overrides Sub InternalReadFromXmlNode(node As XmlNode, inContainerNode As Boolean)
            If inContainerNode Then
                Throw New NotImplementedException($"{NameOf(IP2InternalSensorInfoXmlReader)} does not support reading from inner container node")
            End If
            ReadIdFromXmlNode(node)
            ReadKeyFromXmlNode(node)
            ReadNameFromXmlNode(node)
            ReadDataTypeFromXmlNode(node)
            ReadSiUnitFromXmlNode(node)
            ReadUsUnitFromXmlNode(node)
            ReadEnumKeyFromXmlNode(node)
            ReadEnumNameFromXmlNode(node)
            ReadStateTextsFromXmlNode(node)
        End Sub

        Private Sub ReadIdFromXmlNode(node As XmlNode)
            Dim id As Integer
            ' The id attribute is required; when it is missing or not an integer, TryParse fails
            ' and the read throws.
            If Not Integer.TryParse(Braretix.Shared.Xml.XmlTools.GetAttributeValue("id", node, Nothing), id) Then
                Throw New System.ArgumentException($"The given Xml node doesn't contain a valid id attribute.")
            End If
            ObjectToRead.Id = id
        End Sub

        Private Sub ReadKeyFromXmlNode(node As XmlNode)
            Dim key = Braretix.Shared.Xml.XmlTools.GetAttributeValue("key", node, Nothing)
            If String.IsNullOrEmpty(key) Then
                Throw New System.ArgumentException($"The given Xml node doesn't contain a valid key attribute.")
            End If
            ObjectToRead.Key = key
        End Sub

        Private Sub ReadNameFromXmlNode(node As XmlNode)
            Dim name = Braretix.Shared.Xml.XmlTools.GetAttributeValue("name", node, Nothing)
            If String.IsNullOrEmpty(name) Then
                Throw New System.ArgumentException($"The given Xml node doesn't contain a valid name attribute.")
            End If
            ObjectToRead.Name = name
        End Sub

        Private Sub ReadDataTypeFromXmlNode(node As XmlNode)
            Dim dataType As IP2InternalSensorDataType
            ' The data type is parsed case-insensitively, so "boolean" and "Boolean" give the same
            ' value.
            Dim dataTypeString = Braretix.Shared.Xml.XmlTools.GetAttributeValue("dataType", node, String.Empty)
            If String.IsNullOrEmpty(dataType) OrElse Not [Enum].TryParse(dataTypeString, True, dataType) Then
                Throw New System.ArgumentException($"The given Xml node doesn't contain a valid dataType attribute.")
            End If
            ObjectToRead.DataType = dataType
        End Sub

        Private Sub ReadSiUnitFromXmlNode(node As XmlNode)
            Dim siUnit As EngineeringUnits = EngineeringUnits.NoUnits
            ' Units are read only for Numeric sensors. Other types keep NoUnits even if the
            ' attribute is present; for numeric sensors a missing attribute gives NoUnits and an
            ' unparsable one throws.
            If ObjectToRead.DataType = IP2InternalSensorDataType.Numeric Then
                Dim siUnitString = Braretix.Shared.Xml.XmlTools.GetAttributeValue("siUnit", node, String.Empty)
                If Not String.IsNullOrEmpty(siUnitString) AndAlso Not [Enum].TryParse(siUnitString, True, siUnit) Then
                    Throw New System.ArgumentException($"The given Xml node doesn't contain a valid siUnit attribute.")
                End If
            End If
            ObjectToRead.SiUnit = siUnit
        End Sub

        Private Sub ReadUsUnitFromXmlNode(node As XmlNode)
            Dim usUnit As EngineeringUnits = EngineeringUnits.NoUnits
            If ObjectToRead.DataType = IP2InternalSensorDataType.Numeric Then
                Dim usUnitString = Braretix.Shared.Xml.XmlTools.GetAttributeValue("usUnit", node, String.Empty)
                If Not String.IsNullOrEmpty(usUnitString) AndAlso Not [Enum].TryParse(usUnitString, True, usUnit) Then
                    Throw New System.ArgumentException($"The given Xml node doesn't contain a valid usUnit attribute.")
                End If
            End If
            ObjectToRead.UsUnit = usUnit
        End Sub

        Private Sub ReadEnumKeyFromXmlNode(node As XmlNode)
            Dim enumKey = String.Empty
            ' Only Enumeration sensors read enumKey; other types store an empty string.
            If ObjectToRead.DataType = IP2InternalSensorDataType.Enumeration Then
                enumKey = Braretix.Shared.Xml.XmlTools.GetAttributeValue("enumKey", node, Nothing)
                ' An empty attribute throws, but a missing one leaves Nothing, and
                ' ReadEnumerationStateTextsFromXmlNode then decides whether that is allowed.
                If enumKey?.Length = 0 Then
                    Throw New System.ArgumentException($"The given Xml node doesn't contain a valid enumKey attribute.")
                End If
            End If
            ObjectToRead.EnumKey = enumKey
        End Sub

        Private Sub ReadEnumNameFromXmlNode(node As XmlNode)
            Dim enumName = String.Empty
            If ObjectToRead.DataType = IP2InternalSensorDataType.Enumeration Then
                enumName = Braretix.Shared.Xml.XmlTools.GetAttributeValue("enumName", node, Nothing)
                If enumName?.Length = 0 Then
                    Throw New System.ArgumentException($"The given Xml node doesn't contain a valid enumName attribute.")
                End If
            End If
            ObjectToRead.EnumName = enumName
        End Sub

        Private Sub ReadStateTextsFromXmlNode(node As XmlNode)
            ' Every type other than Boolean and Enumeration is reset to an empty state-text map.
            Select Case ObjectToRead.DataType
                Case IP2InternalSensorDataType.Boolean
                    ReadBooleanStateTextsFromXmlNode(node)
                Case IP2InternalSensorDataType.Enumeration
                    ReadEnumerationStateTextsFromXmlNode(node)
                Case Else
                    ObjectToRead.StateTexts = New Dictionary(Of Integer, String)
            End Select
        End Sub

        'Boolean state texts are defined using boolean format: <false=InactiveText; true=ActiveText> or using legacy numeric format: <0=InactiveText; 1=ActiveText>
        Private Sub ReadBooleanStateTextsFromXmlNode(node As XmlNode)
            Dim stateTexts As New Dictionary(Of Integer, String)
            Dim stateTextsString = Braretix.Shared.Xml.XmlTools.GetAttributeValue("stateTexts", node, String.Empty)
            If Not String.IsNullOrEmpty(stateTextsString) Then
                ' "false=Off; true=On" splits into two parts, each split again on "=" and trimmed,
                ' giving {0:"Off",1:"On"}. Exactly two parts are required, so a third state or a
                ' missing one throws.
                Dim stateTextsStrings = stateTextsString.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                If stateTextsStrings.Length <> 2 Then
                    Throw New ArgumentException($"{stateTextsString} does not represents valid boolean state texts")
                End If
                For Each stateTextString In stateTextsStrings
                    ' A text containing "=" gives more than two pieces and throws; "false=" gives
                    ' only one piece after empty entries are removed and also throws.
                    Dim stateTextStrings = stateTextString.Split(New String() {"="}, StringSplitOptions.RemoveEmptyEntries)
                    If stateTextStrings.Length <> 2 Then
                        Throw New ArgumentException($"{stateTextString} does not represents a valid state text")
                    End If
                    Dim stateIdx As Integer
                    Dim state = stateTextStrings(0).Trim()
                    Dim text = stateTextStrings(1).Trim()
                    Select Case True
                        Case String.Equals(state, "false", StringComparison.OrdinalIgnoreCase)
                            stateIdx = 0
                        Case String.Equals(state, "true", StringComparison.OrdinalIgnoreCase)
                            stateIdx = 1
                        Case Integer.TryParse(state, stateIdx)
                            ' Legacy numbers collapse to 0 or 1, so "5=On" is stored under key 1.
                            stateIdx = If(stateIdx <> 0, 1, 0)
                        Case Else
                            Throw New ArgumentException($"{state} does not represents a valid boolean state")
                    End Select
                    ' Dictionary.Add throws on a repeated state, for example "false=Off;0=Idle"
                    ' where both map to key 0.
                    stateTexts.Add(stateIdx, text)
                Next
                ' When the attribute is absent, StateTexts is not replaced, so a freshly created
                ' sensor keeps its empty map and GetTrueAndFalseTexts falls back to its defaults.
                ObjectToRead.StateTexts = stateTexts
            End If
        End Sub

        Private Sub ReadEnumerationStateTextsFromXmlNode(node As XmlNode)
            Dim stateTexts As New Dictionary(Of Integer, String)
            Dim stateTextsString = Braretix.Shared.Xml.XmlTools.GetAttributeValue("stateTexts", node, String.Empty)
            ' Two forms are valid: an enumKey alone, or enumName together with stateTexts and no
            ' enumKey. Having none of them, an enumKey together with either of the others, or only
            ' one of enumName and stateTexts each throws. IsNullOrEmpty treats a missing attribute
            ' (Nothing) the same as an empty one.
            If Not String.IsNullOrEmpty(ObjectToRead.EnumKey) AndAlso String.IsNullOrEmpty(ObjectToRead.EnumName) AndAlso String.IsNullOrEmpty(stateTextsString) Then
                'All good
            ElseIf String.IsNullOrEmpty(ObjectToRead.EnumKey) AndAlso String.IsNullOrEmpty(ObjectToRead.EnumName) AndAlso String.IsNullOrEmpty(stateTextsString) Then
                Throw New ArgumentException($"The given Xml node doesn't contain a valid enumKey or a combination of both enumName and stateTexts attributes.")
            ElseIf Not String.IsNullOrEmpty(ObjectToRead.EnumKey) AndAlso (Not String.IsNullOrEmpty(ObjectToRead.EnumName) OrElse Not String.IsNullOrEmpty(stateTextsString)) Then
                Throw New ArgumentException($"The given Xml node contains an ambiguous enumeration definition. The use of an enumKey attribute or a combination of both enumName and stateTexts attributes are mutually exclusive.")
            ElseIf String.IsNullOrEmpty(ObjectToRead.EnumName) Then
                Throw New ArgumentException($"The given Xml node doesn't contain a valid enumName attribute.")
            ElseIf String.IsNullOrEmpty(stateTextsString) Then
                Throw New ArgumentException($"The given Xml node doesn't contain a valid stateTexts attribute.")
            Else
                Dim stateTextsStrings = stateTextsString.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                ' A value made only of separators, such as ";;", leaves no entries and is
                ' rejected.
                If stateTextsStrings.Length = 0 Then
                    Throw New ArgumentException($"{stateTextsString} does not represents valid numeric state texts")
                End If
                ' "0=Off;1=Low;5=High" gives {0:"Off",1:"Low",5:"High"}; values need not be
                ' contiguous and may be negative.
                For Each stateTextString In stateTextsStrings
                    Dim stateTextStrings = stateTextString.Split(New String() {"="}, StringSplitOptions.RemoveEmptyEntries)
                    If stateTextStrings.Length <> 2 Then
                        Throw New ArgumentException($"{stateTextString} does not represents a valid state text")
                    End If
                    Dim state = stateTextStrings(0).Trim()
                    Dim text = stateTextStrings(1).Trim()
                    Dim stateIdx As Integer
                    If Not Integer.TryParse(state, stateIdx) Then
                        Throw New ArgumentException($"{state} does not represents a valid numeric state")
                    End If
                    ' A repeated numeric value makes Dictionary.Add throw.
                    stateTexts.Add(stateIdx, text)
                Next
            End If
            ' In the enumKey-only case this stores an empty map.
            ObjectToRead.StateTexts = stateTexts
        End Sub
    End Class

    Public Class IP2InternalSensorsManager
        ''' <summary>
        ''' Only ReadFromXml assigns these fields, once, during type initialization.
        ''' </summary>
        Private Shared _Sensors As IP2InternalSensorInfoCollection

        Private Shared _Definitions As IP2InternalSensorDefinitionInfoCollection

        Public Shared ReadOnly Property Sensors As IP2InternalSensorInfoCollection
            Get
                Return _Sensors
            End Get
        End Property

        Public Shared ReadOnly Property Definitions As IP2InternalSensorDefinitionInfoCollection
            Get
                Return _Definitions
            End Get
        End Property

        ''' <summary>
        ''' Runs before the first use of any shared member; if loading throws, .NET reports a
        ''' TypeInitializationException on every later use of the type.
        ''' </summary>
        Shared Sub New()
            ReadFromAssembly()
        End Sub

        ''' <summary>
        ''' The private constructor prevents instances; everything here is shared.
        ''' </summary>
        Private Sub New()
        End Sub

        Private Shared Sub ReadFromAssembly()
            Dim asm = System.Reflection.Assembly.GetExecutingAssembly()
            Dim definitionText As String
            Dim resourceName = "IP2InternalSensors.xml"
            ' The resource name is the namespace of the Project type followed by
            ' ".IP2InternalSensors.xml".
            Using stream = asm.GetManifestResourceStream($"{GetType(Project).Namespace}.{resourceName}")
                Dim data(CInt(stream.Length - 1)) As Byte
                stream.Read(data, 0, data.Length)
                ' The bytes are decoded as ASCII before XML parsing.
                definitionText = System.Text.Encoding.ASCII.GetString(data)
            End Using
            ReadFromXml(definitionText)
        End Sub

        Private Shared Sub ReadFromXml(text As String)
            Dim doc As New XmlDocument()
            doc.LoadXml(text)

            Dim internalSensors As New IP2InternalSensorInfoCollection()
            ' Both collections are read from the same document element with inContainerNode True;
            ' the sensor reader then looks for its Sensors child.
            ObjectXmlHelper.ReadFromXmlNode(internalSensors, doc.DocumentElement, True)
            _Sensors = internalSensors

            Dim definitions As New IP2InternalSensorDefinitionInfoCollection()
            ObjectXmlHelper.ReadFromXmlNode(definitions, doc.DocumentElement, True)
            _Definitions = definitions
        End Sub

        Public Shared Function GetSupportedDefintitions(platform As Platforms.IP2.IP2Platform) As IP2InternalSensorDefinitionInfoCollection
            ' When platform is Nothing, Nothing is passed as the model type.
            Return Definitions.GetDefinitionsFromDeviceModelType(platform?.DeviceTemplate.ModelType)
        End Function
    End Class
End Namespace
