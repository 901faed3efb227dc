' Models a time of day (hour, minute, second, hundredths) in which 255 stands for "any", and
' converts it to and from four bytes and XML attributes. Every path that reads or emits hour,
' minute or second runs through FilterTimeValue. That function keeps 255 and in-range values and
' replaces anything else with 255 after logging a warning. Hundredths is range-checked only when
' writing binary. The constructors clamp large values before the base class stores them, and the
' shadowed setters write the base class fields directly.
Imports NLog
Imports Braretix.Scheduler.Tool
Imports System.Xml
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.Utils

Namespace Model.Data

    <Serializable()> _
    <Type(GetType(Bacnet.BacnetTimeInfo), GetType(Lon.LonTimeInfo), GetType(IP.BacnetIPTimeInfo))> _
    Public MustInherit Class TimeInfo
        Inherits Network.Data.Bacnet.TimeInfo
        Implements IBinaryData

        Protected Property Logger As NLog.Logger

        Private m_Offset As Integer

        ''' <summary>
        ''' Wildcard value for a field that matches every time. FilterTimeValue returns the same 255
        ''' as a literal.
        ''' </summary>
        Friend Shared ReadOnly Any As Integer = &HFF
        ''' <summary>
        ''' Four bytes in the order hour, minute, second, hundredths, at the offsets declared below.
        ''' </summary>
        Friend Const BinaryArrayLength As Integer = &H4

        Protected Const HourOffset As Integer = &H0
        Protected Const MinuteOffset As Integer = &H1
        Protected Const SecondOffset As Integer = &H2
        Protected Const HundredthsOffset As Integer = &H3

        Public Sub New(ByVal hourValue As Integer, _
                       ByVal minuteValue As Integer, _
                       ByVal secondValue As Integer, _
                       ByVal hundredthsValue As Integer)

            ' Hours at or above 24, and minutes or seconds at or above 60, become Any before
            ' reaching the base constructor. Negative values and hundredths pass through
            ' unchanged. For example, New(25, 30, 0, 0) stores hour 255 and minute 30.
            MyBase.New(CType(IIf(hourValue >= 24, TimeInfo.Any, hourValue), Integer), _
                       CType(IIf(minuteValue >= 60, TimeInfo.Any, minuteValue), Integer), _
                       CType(IIf(secondValue >= 60, TimeInfo.Any, secondValue), Integer), _
                       hundredthsValue)

            Logger = LogManager.GetLogger(LoggerNameProvider.Model)
        End Sub

        ''' <summary>
        ''' Copies another TimeInfo with the same clamping as the numeric constructor.
        ''' </summary>
        Public Sub New(ByVal value As Network.Data.Bacnet.TimeInfo)
            MyBase.New(CType(IIf(value.Hour >= 24, TimeInfo.Any, value.Hour), Integer), _
                       CType(IIf(value.Minute >= 60, TimeInfo.Any, value.Minute), Integer), _
                       CType(IIf(value.Second >= 60, TimeInfo.Any, value.Second), Integer), _
                       value.Hundredths)

            Logger = LogManager.GetLogger(LoggerNameProvider.Model)
        End Sub


#Region "BinaryData"

        Public ReadOnly Property Length As Integer Implements IBinaryData.Length
            Get
                Return BinaryArrayLength
            End Get
        End Property

        ''' <summary>
        ''' Each of the four shadowed setters writes the base class field through Generic.SetField
        ''' by its string name, so the name must match the base field exactly. No range check
        ''' happens in the setter.
        ''' </summary>
        Public Shadows Property Hour As Integer
            Get
                Return MyBase.Hour
            End Get
            Set(ByVal value As Integer)
                Generic.SetField(Of Network.Data.Bacnet.TimeInfo)("m_Hour", value, Me)
            End Set
        End Property

        Public Shadows Property Minute As Integer
            Get
                Return MyBase.Minute
            End Get
            Set(ByVal value As Integer)
                Generic.SetField(Of Network.Data.Bacnet.TimeInfo)("m_Minute", value, Me)
            End Set
        End Property

        Public Shadows Property Second As Integer
            Get
                Return MyBase.Second
            End Get
            Set(ByVal value As Integer)
                Generic.SetField(Of Network.Data.Bacnet.TimeInfo)("m_Second", value, Me)
            End Set
        End Property

        Public Shadows Property Hundredths As Integer
            Get
                Return MyBase.Hundredths
            End Get
            Set(ByVal value As Integer)
                Generic.SetField(Of Network.Data.Bacnet.TimeInfo)("m_Hundredths", value, Me)
            End Set
        End Property

        ''' <summary>
        ''' Starts from four 0xFF bytes, which WriteData then overwrites in full.
        ''' </summary>
        Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
            Dim Result As Byte() = Array.GetArrayInitializedByValue(Of Byte)(Length, &HFF)
            WriteData(Result, 0)
            Return Result
        End Function

        ''' <summary>
        ''' A byte above the field's maximum, other than 255, is logged and stored as 255; for
        ''' example, an hour byte of 24 becomes 255. Hundredths is stored exactly as read, from 0 to
        ''' 255.
        ''' </summary>
        Public Sub ReadData(ByVal value As Byte(), ByVal offset As Integer) Implements IBinaryData.ReadData

            Hour = FilterTimeValue(value(offset + HourOffset), 23, "Wrong hour value {0} read and the hour value was converted to 255.")
            Minute = FilterTimeValue(value(offset + MinuteOffset), 59, "Wrong minute value {0} read and the minute value was converted to 255.")
            Second = FilterTimeValue(value(offset + SecondOffset), 59, "Wrong second value {0} read and the second value was converted to 255.")
            Hundredths = value(offset + HundredthsOffset)

        End Sub

        ''' <summary>
        ''' Filters again on write, so a value set directly through a property still encodes as 255
        ''' when out of range. Hundredths outside 0 to 99 become 255 with no warning; for example,
        ''' 150 writes 255.
        ''' </summary>
        Public Sub WriteData(ByRef value As Byte(), ByVal offset As Integer) Implements IBinaryData.WriteData
            value(HourOffset + offset) = CByte(FilterTimeValue(Hour, 23, "Wrong hour value {0} to write and the hour value was converted to 255."))
            value(MinuteOffset + offset) = CByte(FilterTimeValue(Minute, 59, "Wrong minute value {0} to write and the minute value was converted to 255."))
            value(SecondOffset + offset) = CByte(FilterTimeValue(Second, 59, "Wrong second value {0} to write and the second value was converted to 255."))
            value(HundredthsOffset + offset) = CByte(IIf(Hundredths >= 0 AndAlso Hundredths <= 99, Hundredths, TimeInfo.Any))
        End Sub

        ''' <summary>
        ''' True when value is non-null and has at least offset + 4 bytes.
        ''' </summary>
        Protected Function IsArrayCompatible(ByVal value As Byte(), ByVal offset As Integer) As Boolean
            Return Not value Is Nothing AndAlso Not value.Length < (Length + offset)
        End Function

#End Region

        ''' <summary>
        ''' Only one pattern fails: hour and minute both Any while second holds a concrete value.
        ''' For example, 255:255:30 is invalid, while 255:10:30 and 255:255:255 pass.
        ''' </summary>
        Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
            If Hour.Equals(TimeInfo.Any) Then
                If Minute.Equals(TimeInfo.Any) Then
                    If Not Second.Equals(TimeInfo.Any) Then
                        Return False
                    End If
                End If
            End If
            Return True
        End Function

#Region "XmlData"

        ''' <summary>
        ''' Emits the attributes h, m, s and hs. The first three are filtered as in WriteData, but
        ''' hundredths is written unfiltered.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As XmlWriter, ByVal name As String) Implements IBinaryData.WriteXml
            writer.WriteStartElement(name)
            Text.WriteXmlAttribute(writer, "h", CStr(FilterTimeValue(Hour, 23, "Wrong hour value {0} to write xml and the hour value was converted to 255.")))
            Text.WriteXmlAttribute(writer, "m", CStr(FilterTimeValue(Minute, 59, "Wrong minute value {0} to write xml and the minute value was converted to 255.")))
            Text.WriteXmlAttribute(writer, "s", CStr(FilterTimeValue(Second, 59, "Wrong second value {0} to write and the second value was converted to 255.")))
            Text.WriteXmlAttribute(writer, "hs", CStr(Hundredths))
            writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Reads the same four attributes back, filtering hour, minute and second; hundredths is
        ''' stored without a range check.
        ''' </summary>
        Public Sub ReadXml(ByVal root As XmlElement) Implements IBinaryData.ReadXml
            Hour = FilterTimeValue(System.Convert.ToInt32(Text.ReadXmlAttribute(root, "h")), 23, "Wrong hour value {0} read from xml and the hour value was converted to 255.")
            Minute = FilterTimeValue(System.Convert.ToInt32(Text.ReadXmlAttribute(root, "m")), 59, "Wrong minute value {0} read from xml and the minute value was converted to 255.")
            Second = FilterTimeValue(System.Convert.ToInt32(Text.ReadXmlAttribute(root, "s")), 59, "Wrong second value {0} read from xml and the second value was converted to 255.")
            Hundredths = System.Convert.ToInt32(Text.ReadXmlAttribute(root, "hs"))
        End Sub

#End Region

        ''' <summary>
        ''' Returns value unchanged when it is 255 or within 0 to maxValue. Otherwise it logs
        ''' errorFormat with the value, skipping the log when the format is empty, and returns 255.
        ''' For example, minute 75 with maxValue 59 logs and returns 255, and minute -1 also returns
        ''' 255.
        ''' </summary>
        Private Function FilterTimeValue(ByVal value As Integer, ByVal maxValue As Integer, _
                                         ByVal errorFormat As String) As Integer
            Select Case value
                Case &HFF, _
                     0 To maxValue
                    Return value
            End Select

            If Not String.IsNullOrEmpty(errorFormat) Then
                Logger.Warn(String.Format(errorFormat, value))
            End If

            Return &HFF
        End Function

        ''' <summary>
        ''' Hundredths is omitted and fields are unpadded, so the result reads 7:5:0 rather than
        ''' 07:05:00.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}: {1}:{2}:{3} ", _
            TypeName(Me), Hour, Minute, Second)
        End Function

        ''' <summary>
        ''' True for midnight 0:00:00, for any hour above 23 (including Any), for hour 23 with
        ''' minute above 59, and for 23:59 with second 59 or more. For example, 23:59:58 returns
        ''' False, while 23:59:59 and 23:255:00 return True.
        ''' </summary>
        Public Function IsEndOfDay() As Boolean

            If Hour = 0 AndAlso Minute = 0 AndAlso Second = 0 Then
                Return True
            End If

            If Hour > 23 Then
                Return True
            End If

            If Hour = 23 Then

                If Minute > 59 Then
                    Return True
                End If

                If Minute = 59 Then
                    If Second >= 59 Then
                        Return True
                    End If
                End If

            End If

            Return False
        End Function

        ''' <summary>
        ''' Empty only when hour, minute and second are all Any; hundredths is ignored.
        ''' </summary>
        Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
            If Hour.Equals(TimeInfo.Any) Then
                If Minute.Equals(TimeInfo.Any) Then
                    If Second.Equals(TimeInfo.Any) Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function


        ''' <summary>
        ''' Formats a TimeValue's time as hh:mm:ss.hh with two-digit padding. A field holding 255
        ''' prints as 255, for example 08:255:00.00.
        ''' </summary>
        Public Shared Function GetDeviceFormatTimeText(ByVal value As Network.Data.Bacnet.TimeValue) As String

            Return String.Format("{0}:{1}:{2}.{3}", value.Time.Hour.ToString("00"), value.Time.Minute.ToString("00"), _
            value.Time.Second.ToString("00"), value.Time.Hundredths.ToString("00"))

        End Function

    End Class

End Namespace
