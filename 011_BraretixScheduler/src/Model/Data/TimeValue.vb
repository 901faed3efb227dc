' Holds one schedule entry, a time plus a typed value, and converts it between a fixed 9-byte
' binary record and an XML element. The binary path runs GetBuffer into WriteData and back through
' ReadData; the XML path runs WriteXml and ReadXml, with concrete subclasses supplying how the
' numeric value is written and read. Both read paths consult the owning Schedule's TypeCode, and
' ReadData also sets it from the first numeric record when it is still Null. The stored type index
' makes IsValidData and IsEmpty short-circuit when it is NotDefined.
Imports Braretix.Scheduler.Interface
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI
Imports NLog
Imports Braretix.Scheduler.Utils

Namespace Model.Data

    ''' <summary>
    ''' Abstract base; each subclass must implement WriteNumericValue and ReadNumericValue for the
    ''' XML value element.
    ''' </summary>
    <Enums.Type(GetType(Braretix.Scheduler.Model.Data.Bacnet.BacnetTimeValue),
        GetType(Braretix.Scheduler.Model.Data.Lon.LonTimeValue),
        GetType(Braretix.Scheduler.Model.Data.IP.BacnetIPTimeValue))>
    Public MustInherit Class TimeValue
        Inherits Braretix.Network.Data.Bacnet.TimeValue
        Implements IBinaryData

        ''' <summary>
        ''' Binary layout: time info in bytes 0–3, one schedule type byte at 4, and a 4-byte value
        ''' at 5 to 8, so 5 + 4 gives the 9-byte total.
        ''' </summary>
        Friend Const ValueLength As Integer = 4
        Friend Const TimeInfoOffset As Integer = 0
        Friend Const TypeOffset As Integer = 4
        Friend Const ValueOffset As Integer = 5

        Friend Const BinaryArrayLength As Integer = 9

        Protected MustOverride Sub WriteNumericValue(ByVal writer As Xml.XmlWriter)
        Protected MustOverride Function ReadNumericValue(ByVal root As Xml.XmlElement) As String

        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Model)

        Private m_Offset As Integer
        ''' <summary>
        ''' When set, WriteData writes a zero type byte, or skips the record entirely at end of day,
        ''' and IsValidData accepts a missing value.
        ''' </summary>
        Private m_EndOfPeriod As Boolean = False

        Public Property Schedule As Schedule

        Public Property StartWeekDay As DayOfWeek

        Public Property EndOfPeriod As Boolean
            Get
                Return Me.m_EndOfPeriod
            End Get
            Set(value As Boolean)
                Me.m_EndOfPeriod = value
            End Set
        End Property


        ''' <summary>
        ''' Length of the data
        ''' </summary>
        ''' <value>The length</value>
        Public ReadOnly Property Length As Integer Implements IBinaryData.Length
            Get
                Return Me.BinaryArrayLength
            End Get
        End Property

        ''' <summary>
        ''' Lazily creates an all-Any TimeInfo, so ReadData and WriteData always have an instance to
        ''' work on even before any time was assigned.
        ''' </summary>
        Public Shadows Property Time As TimeInfo
            Get
                If (MyBase.Time Is Nothing) Then
                    MyBase.Time = DataManager.Instance.GetObjectInstance(Of TimeInfo)(TimeInfo.Any, TimeInfo.Any, TimeInfo.Any, TimeInfo.Any)
                End If
                Return MyBase.Time
            End Get
            Set(value As TimeInfo)
                MyBase.Time = value
            End Set
        End Property

        Public Shadows Property Value As Object
            Get
                Return MyBase.Value
            End Get
            Set(ByVal value As Object)
                MyBase.Value = value
            End Set
        End Property

        Private m_Index As ScheduleType

        ''' <summary>
        ''' Set only by ReadData and ReadXml through the backing field; the property setter is the
        ''' only external way to change it.
        ''' </summary>
        Public Property Index As ScheduleType
            Get
                Return m_Index
            End Get
            Set(ByVal value As ScheduleType)
                m_Index = value
            End Set
        End Property


        ''' <summary>
        ''' The owner is required, because reading and writing both use its TypeCode and Type.
        ''' </summary>
        Public Sub New(owner As Schedule)
            Me.Schedule = owner
        End Sub

        Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
            ' Pre-filling with 255 matters: when WriteData skips an end-of-day, end-of-period
            ' entry, the caller receives nine 255 bytes.
            Dim buffer = Tool.Array.GetArrayInitializedByValue(Of Byte)(Me.Length, 255)
            WriteData(buffer, 0)
            Return buffer
        End Function

        Public Sub ReadData(buffer As Byte(), offset As Integer) Implements IBinaryData.ReadData
            Time.ReadData(buffer, offset + TimeInfoOffset)


            m_Index = CType(buffer(offset + TypeOffset), ScheduleType)

            Select Case m_Index
                ' For numeric types, the schedule's established type wins over the byte in the
                ' record. For example, a Float record read into a schedule already typed
                ' Enumerated is decoded as Enumerated.
                Case ScheduleType.Boolean, ScheduleType.UnsignedInteger,
                        ScheduleType.SignedInteger, ScheduleType.[Float], ScheduleType.Enumerated

                    If (Schedule.TypeCode <> ScheduleType.Null) Then
                        m_Index = Schedule.TypeCode
                    Else
                        ' The first numeric record read into an untyped schedule fixes the type
                        ' for the whole schedule.
                        Schedule.TypeCode = m_Index
                        If Logger.IsDebugEnabled Then
                            Logger.Debug(String.Format("the schedule {0}'s type changed from time value type {1}", Schedule.Index, m_Index.ToString()))
                        End If
                    End If

                    Value = GetValueFromBinary(buffer, offset + ValueOffset, m_Index)
                ' Null and unknown type bytes both yield an empty string value rather than
                ' Nothing, so IsValidData still holds when the time is valid.
                Case ScheduleType.[Null]
                    Value = ""

                Case Else
                    Value = ""
            End Select

            If IsValidData AndAlso Logger.IsDebugEnabled Then
                ' Logs the type byte followed by the four value bytes as raw numbers.
                Logger.Debug(String.Format(" TimeValue: Time: {5} TypeIndex {0} and Value ({1}, {2}, {3}, {4})", buffer(TypeOffset + offset), buffer(TypeOffset + offset + 1), buffer(TypeOffset + offset + 2), buffer(TypeOffset + offset + 3), buffer(TypeOffset + offset + 4), Time.ToSystemDate().ToString("HH:mm:ss")))
            End If

            ' A binary record carries no weekday, so 255 is stored, which lies outside DayOfWeek's
            ' 0–6 range; ReadXml uses the same default.
            StartWeekDay = CByte(255)
        End Sub

        ''' <summary>
        ''' Subclasses may override this to decode the four value bytes in their own format.
        ''' </summary>
        Protected Overridable Function GetValueFromBinary(value As Byte(), offset As Integer, index As ScheduleType) As Object
            Return Tool.Convert.ToObject(value, offset, 0, index)
        End Function


        Public Sub WriteData(ByRef buffer As Byte(), offset As Integer) Implements IBinaryData.WriteData
            ' The record is written unless the time is end of day and the entry also ends a
            ' period; in that case the buffer is left untouched.
            If Not Time.IsEndOfDay OrElse Not EndOfPeriod Then
                Time.WriteData(buffer, offset + TimeInfoOffset)

                Dim data = Tool.Array.GetArrayInitializedByValue(Of Byte)(ValueLength, 255)
                ' An end-of-period marker or a null value is encoded as type byte 0 with a zero
                ' value.
                If EndOfPeriod OrElse Text.IsValueNull([Value]) Then
                    buffer(offset + TypeOffset) = 0
                    data = Convert.ToArray(0, 0, ValueLength)
                Else
                    buffer(offset + TypeOffset) = CByte(Schedule.TypeCode)
                    ' The value is re-encoded through the schedule's type, not the value's own
                    ' runtime type.
                    data = Convert.ToArray(Convert.ToValue(Schedule.TypeCode, [Value].ToString(), Schedule.Type), 0, ValueLength)
                End If

                If Logger.IsDebugEnabled Then
                    Logger.Debug(String.Format(" TimeValue: Time: {5} TypeIndex {0} and Value ({1}, {2}, {3}, {4})", buffer(TypeOffset + offset), data(0), data(1), data(2), data(3), Time.ToSystemDate().ToString("HH:mm:ss")))
                End If
                System.Array.Copy(data, 0, buffer, ValueOffset + offset, ValueLength)
            End If
        End Sub

        Protected Function IsArrayCompatible(value As Byte(), offset As Integer) As Boolean
            ' The buffer must hold nine bytes from the offset onward; for example, offset 3 needs
            ' a length of at least 12.
            Return (value IsNot Nothing AndAlso value.Length >= Length + offset)
        End Function

        Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
            If m_Index = ScheduleType.NotDefined Then
                Return False
            Else
                ' A missing value is acceptable only for an end-of-period entry.
                Return Time IsNot Nothing AndAlso Time.IsValidData AndAlso (Value IsNot Nothing OrElse EndOfPeriod)
            End If
        End Function


        Public Sub WriteXml(ByVal writer As Xml.XmlWriter, name As String, valueDayOfWeek As Integer)

            writer.WriteStartElement(name)

            Text.WriteXmlAttribute(writer, "DayOfWeek", valueDayOfWeek)

            'the time info
            Time.WriteXml(writer, "Time")

            writer.WriteStartElement("Value")

            ' TypeName and TypeIndex are taken from the value's own type, detected before any
            ' conversion below. A null value writes Null and no value attributes.
            Dim valueType As ScheduleType = ScheduleType.[Null]
            If Not Text.IsValueNull(Value) Then
                valueType = [Enum].GetScheduleType(Value)
                If valueType <> Schedule.TypeCode AndAlso Schedule.TypeCode <> ScheduleType.Null Then
                    ' This replaces Value itself with the schedule-typed value, so writing XML can
                    ' change the entry's value.
                    Value = Convert.ToValue(Schedule.TypeCode, [Value].ToString(), Schedule.Type)
                End If
                If Not Text.IsValueNull([Value]) Then
                    WriteNumericValue(writer)
                    Text.WriteXmlAttribute(writer, "TypeValueName", Attribute.GetTypeDisplayNameAttribute(Schedule.Type).DisplayName)
                    Text.WriteXmlAttribute(writer, "Value", Value.ToString())
                End If
            End If

            Text.WriteXmlAttribute(writer, "TypeName", valueType.ToString())
            Text.WriteXmlAttribute(writer, "TypeIndex", System.Convert.ToInt32(valueType))
            writer.WriteEndElement()
            writer.WriteEndElement()
        End Sub

        Public Sub WriteXml(ByVal writer As Xml.XmlWriter, name As String) Implements IBinaryData.WriteXml
            WriteXml(writer, name, StartWeekDay)
        End Sub


        Public Sub ReadXml(ByVal root As Xml.XmlElement) Implements IBinaryData.ReadXml
            'Initialize the time
            Time = DataManager.Instance.GetObjectInstance(Of TimeInfo)(TimeInfo.Any, TimeInfo.Any, TimeInfo.Any, TimeInfo.Any)

            ' With no DayOfWeek attribute, the default is 255, matching what ReadData stores.
            StartWeekDay = Text.ReadXmlAttribute(root, "DayOfWeek", {CStr(CByte(255))})

            Time.ReadXml(root.SelectSingleNode("Time"))

            Dim valueElement = CType(root.SelectSingleNode("Value"), Xml.XmlElement)

            m_Index = System.Convert.ToInt32(Text.ReadXmlAttribute(valueElement, "TypeIndex"))
            Dim systemType As System.Type = Nothing
            Dim typeName As String = Text.ReadXmlAttribute(valueElement, "TypeValueName")
            ' Type priority: first the schedule's own type if it has one, then the TypeValueName
            ' from the XML if it is known, and finally the default type for the type index.
            If m_Index <> ScheduleType.Null AndAlso m_Index <> ScheduleType.NotDefined Then
                If Schedule.TypeCode <> ScheduleType.Null Then
                    systemType = Schedule.Type
                Else
                    If [Enum].Exist(typeName) Then
                        systemType = [Enum].Item(typeName)
                    End If
                End If
                If systemType Is Nothing Then
                    systemType = Convert.GetSystemType(m_Index)
                End If
                ' The subclass returns the raw numeric text, which is turned into a local decimal
                ' expression before conversion. Unlike ReadData, this never sets
                ' Schedule.TypeCode.
                Value = Convert.ToValue(m_Index, Convert.ToLocalDecimalExpression(ReadNumericValue(valueElement)), systemType)
            Else
                Value = ""
            End If
        End Sub

        Public Sub CheckError()
            ' A valid entry that is not an end-of-period marker must carry a non-empty value.
            If IsValidData AndAlso Not EndOfPeriod AndAlso String.IsNullOrEmpty(Value) Then
                Throw New ScheduleException(String.Format("Null value event error"))
            End If
        End Sub

        Friend Shared Function ArrayToValue(value As Byte(), offset As Integer) As Object
            ' The byte at the offset is taken as an ASN primitive type tag, which picks the system
            ' type that the whole array is decoded as.
            Return Network.Data.Bacnet.Asn.AsnDecoder.Decode(Network.Data.Bacnet.Asn.AsnUtils.GetSystemTypeFromPrimitiveType(CType(value(offset), Network.Data.Bacnet.Asn.AsnPrimitiveType)), value)
        End Function


        Public Overrides Function ToString() As String
            Return String.Format("{0}: [{1}] - Value:{2}", TypeName(Me), Time.ToString(), Value)
        End Function

        Public Sub ConvertValue(manager As ScheduleManager)
            ' The current value is read as an Int32 and converted to the schedule's type, using
            ' the model type mapped from the manager's editor type.
            Me.Value = Convert.ToValue(Convert.EditorToModel(manager.EditorType), System.Convert.ToInt32(Me.Value), manager.Schedule.Type)

        End Sub

        Public Sub ChangeType(newType As System.Type)
            If (Value Is Nothing OrElse String.IsNullOrEmpty(Value)) Then
                Value = ""
                Return
            End If
            ' The value passes through Int32 on its way to the new type, so it must convert to an
            ' integer, and any fractional part is lost.
            Me.Value = Convert.ToValue(CStr(System.Convert.ToInt32(Value)), newType)
        End Sub

        Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
            If m_Index = ScheduleType.NotDefined Then
                Return True
            Else
                ' Empty means both a missing or empty time and a missing or empty value; either
                ' one alone is not enough.
                Return (Time Is Nothing OrElse Time.IsEmpty) AndAlso (Value Is Nothing OrElse String.IsNullOrEmpty(Value))
            End If
        End Function

    End Class
End Namespace
