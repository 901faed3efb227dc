Imports System.Text
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Units
Namespace Platforms.Common
    ''' <summary>
    ''' Base for writing a project's points as a set of BACnet EDE files: the main file, object
    ''' types, state texts and units. All four file names come from one master path. Every column
    ''' uses the current culture's list separator. Subclasses add the point rows in WriteEdeData.
    ''' </summary>
    Public MustInherit Class EdeExporterBase
        ' ********************************************************************************
        '   Fields
        ' ********************************************************************************
        Public Const ObjectType_AnalogInput As String = "Analog Input"
        Public Const ObjectType_AnalogOutput As String = "Analog Output"
        Public Const ObjectType_AnalogValue As String = "Analog Value"
        Public Const ObjectType_BinaryInput As String = "Binary Input"
        Public Const ObjectType_BinaryOutput As String = "Binary Output"
        Public Const ObjectType_BinaryValue As String = "Binary Value"
        Public Const ObjectType_Calendar As String = "Calendar"
        Public Const ObjectType_PidLoop As String = "Loop"
        Public Const ObjectType_MultiStateInput As String = "Multistate Input"
        Public Const ObjectType_MultiStateOutput As String = "Multistate Output"
        Public Const ObjectType_Schedule As String = "Schedule"
        Public Const ObjectType_MultiStateValue As String = "Multistate Value"
        Public Const ObjectType_TrendLog As String = "Trend Log"
        Public Const ObjectType_PulseConverter As String = "Pulse Converter"
        ' ********************************************************************************
        '   Private
        ' ********************************************************************************
        Private m_Project As Project
        Private m_EdeFilePath As String = ""
        Private m_ObjectTypeFilePath As String = ""
        Private m_StateTextFilePath As String = ""
        Private m_UnitsFilePath As String = ""
        Private m_ListSeperator As String = ""
        Private m_DecimalSeperator As String = ""
        Private m_PointKeyNames As New List(Of String)
        Private m_StateTexts As EdeStateTextDictionary
        Private m_FloatingPairs As New List(Of Integer)
        ' ********************************************************************************
        '   Constructor
        ' ********************************************************************************
        Public Sub New(Project As Project, filename As String)
            m_Project = Project
            m_StateTexts = New EdeStateTextDictionary(Project)


            'PROPERTIES.

            Dim folder As String = IO.Path.GetDirectoryName(filename)
            Dim fname As String = IO.Path.GetFileNameWithoutExtension(filename)
            Dim extn As String = IO.Path.GetExtension(filename)
            ' The name check ignores case but uses the current culture. Example: "Plant_ede.csv"
            ' gives "Plant_ObjTypes.csv", "Plant_StateText.csv" and "Plant_Units.csv" in the same
            ' folder.
            If Not fname.EndsWith("_ede", StringComparison.CurrentCultureIgnoreCase) Then
                Throw New Exception("Master EDE file name (without extension) must end with _ede.")
            End If

            m_EdeFilePath = filename
            ' Removes the four characters of "_ede", which the check above guarantees are there.
            fname = fname.Substring(0, fname.Length - 4)
            m_ObjectTypeFilePath = IO.Path.Combine(folder, fname & "_ObjTypes" & extn)
            m_StateTextFilePath = IO.Path.Combine(folder, fname & "_StateText" & extn)
            m_UnitsFilePath = IO.Path.Combine(folder, fname & "_Units" & extn)
            ' Each file and header line below uses these culture separators, so a reader needs the
            ' same culture settings to split the columns.
            m_ListSeperator = System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator
            m_DecimalSeperator = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator

            'DEFAULTS AND DEFAULT HEADER FIELDS.

            DeviceInstance = -1
            ControllerName = Project.Name
            ProjectName = Project.Name
            VersionOfReferenceFile = 1.0F
            TimeStampOfLastChange = Project.LastModificationDate
            AuthorOfChange = Project.LastModificationBy
        End Sub
        ' **************************************************************
        '   HEADER SECTION
        '   Some of these properties are specific to a device type,
        '   other to control system integrators. They are required in
        '   the header section of the EDE file.
        ' **************************************************************
        Private Shared Function CamelCase(ByVal text As String) As String
            Dim temp As New StringBuilder(text.Trim)
            If temp.Length = 0 Then Return temp.ToString
            temp(0) = CChar(temp(0).ToString.ToUpper)
            Dim i As Integer = temp.ToString.IndexOf(" ")
            Do While i > 0 And i < temp.Length - 1
                temp(i + 1) = CChar(temp(i + 1).ToString.ToUpper)
                i = temp.ToString.IndexOf(" ", i + 1)
            Loop
            Return temp.ToString.Replace(" ", "")
        End Function
        ''' <summary>
        ''' Builds "&lt;Controller&gt;_&lt;Value&gt;" and adds a suffix starting at _2 while that
        ''' key is in m_PointKeyNames. Example: "Ahu1_SupplyTemp", then "Ahu1_SupplyTemp_2".
        ''' </summary>
        Protected Friend Function GetUniqueKey(Value As String) As String
            Dim result As String = $"{CamelCase(ControllerName)}_{CamelCase(Value)}"
            Dim temp As String = result
            Dim i As Integer = 1
            Do While m_PointKeyNames.Contains(temp)
                i += 1
                temp = $"{result}_{i}"
            Loop
            Return temp
        End Function
        ''' <summary>
        ''' Properly flags (adds double quote) any text properties with list separators or included double-quote. This prevents these characters from getting confused for EDE list separators.
        ''' </summary>
        ''' <param name="keyname">Gets the unique string that represents a property value (Camel-case of control name and property value)</param>
        ''' <param name="deviceInstance">
        ''' Usually optional and left empty without consequence - this is an integer value 
        ''' used to identify where a project can be applied. In most cases, it is set to 
        ''' minus-1 (-1) to indicate that the object can be used on ANY device instance. 
        ''' When a value other than minus-1 is encountered within an EDE file, this means 
        ''' that the associated object can be used on device instances that match this value only.
        ''' </param>
        ''' <param name="objectName">Short name of the property value as will be displayed in BACnet/IP clients.</param>
        ''' <param name="objectType">BACnet object type - defines the network behavior of the value (i.e. Analog-Input, Digital-Output, etc)</param>
        ''' <param name="objectInstance">Optional value - serves as a type of identifier.</param>
        ''' <param name="description">Longer/more descriptive version of the objectname - this might be used to populate descriptions for BACnet/IP clients.</param>
        ''' <param name="defaultValue">The value/state a property should have at startup/device-reset.</param>
        ''' <param name="minValue">Only used for certain properties, this sets the minimum value a user can/should accept.</param>
        ''' <param name="maxValue">Same as minvalue, but represents the maximum value a user can/should accept.</param>
        ''' <param name="commandable">Specifies whether a property can be directly written to (i.e. to change relay state, or fan-speed).</param>
        ''' <param name="supportCOV">Specifies if a change of value should be transmitted over the BACnet/IP network.</param>
        ''' <param name="hiLimit">High limit value - object type specific</param>
        ''' <param name="loLimit">Low limit value - object type specific</param>
        ''' <param name="stateTextReference">The state-text-reference field defines the state texts of properties with a tri-state current value or command value or a set of discrete numerical values</param>
        ''' <param name="unitCode">Defines code for units of measure as defined in the BACnet standard</param>
        ''' <returns>System.String</returns>
        Protected Function FormatLineEDE(keyname As String, deviceInstance As String, objectName As String, objectType As String, objectInstance As String, description As String, defaultValue As String, minValue As String, maxValue As String, commandable As String, supportCOV As String, hiLimit As String, loLimit As String, stateTextReference As String, unitCode As String) As String
            ' Only these three free-text fields are wrapped in quotes when they contain the
            ' separator or a quote. All other fields are joined as passed.
            If keyname.Contains(ListSeperator) Or keyname.Contains("""") Then keyname = """" & keyname.Replace("""", """""") & """"
            If objectName.Contains(ListSeperator) Or objectName.Contains("""") Then objectName = """" & objectName.Replace("""", """""") & """"
            If description.Contains(ListSeperator) Or description.Contains("""") Then description = """" & description.Replace("""", """""") & """"
            ' Seventeen columns in the order of the header row written in WriteEDE. The last two
            ' (vendor-specific-address, program-object-instance) are always empty.
            Return String.Join(ListSeperator,
                               keyname,
                               deviceInstance,
                               objectName,
                               objectType,
                               objectInstance,
                               description,
                               defaultValue,
                               minValue,
                               maxValue,
                               commandable,
                               supportCOV,
                               hiLimit,
                               loLimit,
                               stateTextReference,
                               unitCode,
                               "",
                               "")
        End Function
        ' ********************************************************************************
        '   Methods
        ' ********************************************************************************
        Public Sub Export()
            ' Verification runs first, so no file is written when a header value is missing. Each
            ' step overwrites any existing file.
            VerifyHeaderProperties()
            WriteEDE()
            WriteObjectTypes()
            WriteStateTexts()
            WriteUnitFiles()
        End Sub
        Private Sub WriteEDE()
            Dim header As New StringBuilder
            header.AppendFormat("PROJECT_NAME{1}{2}{0}", vbCrLf, ListSeperator, ProjectName)
            ' "0.0######" always keeps at least one decimal, in the current culture. Example: 1.0F
            ' gives "1.0", or "1,0" where the decimal separator is a comma.
            header.AppendFormat("VERSION_OF_REFERENCEFILE{1}{2:0.0######}{0}", vbCrLf, ListSeperator, VersionOfReferenceFile)
            ' The date uses the current culture's default date and time format.
            header.AppendFormat("TIMESTAMP_OF_LAST_CHANGE{1}{2}{0}", vbCrLf, ListSeperator, TimeStampOfLastChange)
            header.AppendFormat("AUTHOR_OF_LAST_CHANGE{1}{2}{0}", vbCrLf, ListSeperator, AuthorOfChange)
            header.AppendFormat("VERSION_OF_LAYOUT{1}{2}{0}", vbCrLf, ListSeperator, VersionOfLayout)
            ' This column list must stay in the same order as the fields joined in FormatLineEDE.
            header.AppendFormat("#keyname{1}device-object-instance{1}object-name{1}object-type{1}object-instance{1}description{1}present-value-default{1}min-present-value{1}max-present-value{1}commandable{1}supports-COV{1}hi-limit{1}low-limit{1}state-text-reference{1}unit-code{1}vendor-specific-address{1}program-object-instance{0}", vbCrLf, ListSeperator)

            ' The header is handed to the subclass, which adds the point rows. This method writes
            ' no file itself.
            WriteEdeData(header)
        End Sub
        Private Sub WriteObjectTypes()
            ' Every comma in the resource text becomes the list separator, including any comma
            ' inside a text value.
            IO.File.WriteAllText(ObjectTypeFilePath, My.Resources.Object_Type.Replace(",", ListSeperator))
        End Sub
        Private Sub WriteStateTexts()
            Dim str As New StringBuilder

            str.AppendLine("#State Text Reference")
            ' Extra columns run from "Text 3" up to MaxMemberCount. Example: a maximum of 5 adds
            ' Text 3, Text 4 and Text 5. A maximum of 2 or less adds none.
            Dim header As String = "#Reference Number,Text 1 or Inactive-Text,Text 2 or Active-Text".Replace(",", ListSeperator)
            For i As Integer = 2 To m_StateTexts.MaxMemberCount - 1
                header &= $"{ListSeperator}Text {i + 1}"
            Next
            str.AppendLine(header)

            For Each key As Integer In m_StateTexts.Keys
                ' CChar keeps only the first character of the list separator.
                str.AppendLine(m_StateTexts.GetEdeString(key, CChar(ListSeperator)))
            Next

            IO.File.WriteAllText(StateTextFilePath, str.ToString)
        End Sub
        Private Sub WriteUnitFiles()
            Dim str As New StringBuilder
            str.AppendLine("#Encoding of BACnet Engineering Units")
            str.AppendLine($"#Code{ListSeperator}Unit Text")

            For Each unitCode As EngineeringUnits In [Enum].GetValues(GetType(EngineeringUnits))
                Dim enumFormat As New EngineeringUnitsFormat(unitCode)
                ' Only unit codes below 256 are listed. Each line is the numeric code, the
                ' separator, then the unit name.
                If unitCode < 256 Then
                    str.AppendFormat("{1}{0}{2}{3}", ListSeperator, CInt(unitCode), enumFormat.Units.Name, vbCrLf)
                End If
            Next
            IO.File.WriteAllText(UnitsFilePath, str.ToString)
        End Sub

        Private Sub VerifyHeaderProperties()
            Dim list As New List(Of String)
            If AuthorOfChange.Length = 0 Then list.Add(NameOf(AuthorOfChange))
            If ControllerName.Length = 0 Then list.Add(NameOf(ControllerName))
            If ProjectName.Length = 0 Then list.Add(NameOf(ProjectName))
            ' All missing names are reported in one exception. Example: "Missing property values
            ' for ControllerName, ProjectName."
            If list.Count > 0 Then Throw New Exception($"Missing property value{IIf(list.Count = 1, "", "s")} for {String.Join(", ", list)}.")
        End Sub

        Protected MustOverride Sub WriteEdeData(ByVal stringBuilder As System.Text.StringBuilder)
        ' ********************************************************************************
        '   Properties
        ' ********************************************************************************
        Public Property AuthorOfChange As String
            Get
                ' Falls back to the project's Author, then to "Unknown". The result is stored in
                ' the field, so a later change to Project.Author is not picked up. Setting an
                ' empty value brings the fallback back.
                If String.IsNullOrEmpty(m_AuthorOfChange) Then
                    If Not String.IsNullOrEmpty(m_Project?.Author) Then
                        m_AuthorOfChange = m_Project.Author
                    Else
                        m_AuthorOfChange = "Unknown"
                    End If
                End If

                Return m_AuthorOfChange
            End Get
            Set(value As String)
                m_AuthorOfChange = value
            End Set
        End Property
        Private m_AuthorOfChange As String
        Public Property ControllerName As String
        Public ReadOnly Property DecimalSeperator As String
            Get
                Return m_DecimalSeperator
            End Get
        End Property
        Public Property DeviceInstance As Integer
        Public ReadOnly Property ListSeperator As String
            Get
                Return m_ListSeperator
            End Get
        End Property
        Public ReadOnly Property ObjectTypeFilePath As String
            Get
                Return m_ObjectTypeFilePath
            End Get
        End Property
        Public ReadOnly Property EdeFilePath As String
            Get
                Return m_EdeFilePath
            End Get
        End Property
        Public ReadOnly Property FloatingPairs As List(Of Integer)
            Get
                Return m_FloatingPairs
            End Get
        End Property
        Public ReadOnly Property Project As Project
            Get
                Return m_Project
            End Get
        End Property
        Public Property ProjectName As String
        Public ReadOnly Property StateTextFilePath As String
            Get
                Return m_StateTextFilePath
            End Get
        End Property
        Public ReadOnly Property StateTexts As EdeStateTextDictionary
            Get
                Return m_StateTexts
            End Get
        End Property
        Public Property TimeStampOfLastChange As Date
        Public ReadOnly Property UnitsFilePath As String
            Get
                Return m_UnitsFilePath
            End Get
        End Property
        Public ReadOnly Property VersionOfLayout As String
            Get
                ' Uses the culture's decimal separator. Example: "2,1" where the decimal separator
                ' is a comma.
                Return $"2{DecimalSeperator}1"
            End Get
        End Property
        Public Property VersionOfReferenceFile As Single
    End Class
End Namespace
