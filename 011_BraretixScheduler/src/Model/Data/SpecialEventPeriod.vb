' Represents a special-event period that holds either an inline calendar entry or a reference to a
' calendar object, and converts it to and from a fixed 10-byte binary block and XML. m_Index
' records which of the two forms is active: the constructors, ReadData and ReadXml set it, and
' IsValidData and WriteXml branch on it. WriteData, ToString, CheckError and IsEmpty instead test
' whether CalendarReference is set, so the reference wins whenever both are present. The binary
' layout is a type byte at offset 0, followed by the chosen form's bytes from offset 1.
Imports NLog
Imports Braretix.Scheduler.Tool
Imports System.Xml
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.Utils

Namespace Model.Data

    <Type(GetType(Bacnet.BacnetSpecialEventPeriod), GetType(Lon.LonSpecialEventPeriod), GetType(IP.BacnetIPSpecialEventPeriod))> _
    Public MustInherit Class SpecialEventPeriod
        Inherits Network.Data.Bacnet.SpecialEventPeriod
        Implements IBinaryData

        Protected Property Logger As NLog.Logger

        ''' <summary>
        ''' Fixed block size: one type byte at TypeOffset, with the entry or reference payload
        ''' starting at CalendarEntryOffset; GetBuffer allocates exactly this many bytes.
        ''' </summary>
        Friend Const BinaryArrayLength As Integer = 10
        Friend Const CalendarEntryOffset As Integer = &H1

        Friend Const TypeOffset As Integer = &H0
        ''' <summary>
        ''' Type-byte values: 1 marks a calendar reference and 0 an inline calendar entry. ReadData
        ''' matches them as the literals 0 and 1, so these constants and those cases must stay in
        ''' step.
        ''' </summary>
        Friend Const ObjectIdentifierType As Integer = &H1
        Friend Const CalendarEntryType As Integer = &H0

        Dim m_Offset As Integer

        Private m_Name As String

        ''' <summary>
        ''' Active form selector, holding CalendarEntryType or ObjectIdentifierType. It stays 0
        ''' (entry) after the parameterless constructor.
        ''' </summary>
        Private m_Index As Integer

        Public ReadOnly Property Length As Integer Implements IBinaryData.Length
            Get
                Return BinaryArrayLength
            End Get
        End Property

        ''' <summary>
        ''' Shadows the base property with the model type. The getter creates and stores a wildcard
        ''' entry (any month, week and weekday) when the base has none, so merely reading it, as
        ''' IsEmpty, ToString and WriteData do, can populate the base.
        ''' </summary>
        Public Shadows Property CalendarEntry() As Model.Data.CalendarEntry
            Get
                If MyBase.CalendarEntry Is Nothing Then
                    MyBase.CalendarEntry = DataManager.Instance.GetObjectInstance(Of Data.CalendarEntry)(StaticMonthMenu.Any, _
                                                                              StaticWeekMenu.Any, _
                                                                              StaticWeekDayMenu.Any)
                End If

                Return CType(MyBase.CalendarEntry, CalendarEntry)
            End Get
            Set(ByVal value As CalendarEntry)
                MyBase.CalendarEntry = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows the base reference with the model type; the setter stores the value in the base
        ''' as an ObjectIdentifier.
        ''' </summary>
        Public Shadows Property CalendarReference() As CalendarReference
            Get
                Return CType(MyBase.CalendarReference, CalendarReference)
            End Get
            Set(ByVal value As CalendarReference)
                MyBase.CalendarReference = CType(value, Network.Data.Bacnet.ObjectIdentifier)
            End Set
        End Property

        Public Sub New()
            Logger = LogManager.GetLogger(LoggerNameProvider.Model)
        End Sub

        Public Sub New(ByVal value As CalendarEntry)
            Logger = LogManager.GetLogger(LoggerNameProvider.Model)
            CalendarEntry = value
            m_Index = CalendarEntryType
        End Sub

        Public Sub New(ByVal Id As CalendarReference)
            Logger = LogManager.GetLogger(LoggerNameProvider.Model)
            CalendarReference = Id
            m_Index = ObjectIdentifierType
        End Sub


#Region "BinaryData"

        ''' <summary>
        ''' Pre-fills the buffer with 0xFF, so any bytes WriteData does not touch stay 0xFF.
        ''' </summary>
        Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
            Dim Result As Byte() = Array.GetArrayInitializedByValue(Of Byte)(Length, &HFF)
            WriteData(Result, 0)
            Return Result
        End Function

        ''' <summary>
        ''' Reads the type byte first. A 0 builds a calendar entry from the bytes after it and
        ''' clears the reference. A 1 reads a big-endian unsigned id at offset+1 and looks up a
        ''' reference with an empty name. Any other type byte leaves both properties as they were
        ''' but is still kept in m_Index, so IsValidData then returns False.
        ''' </summary>
        Public Sub ReadData(ByVal value As Byte(), ByVal offset As Integer) Implements IBinaryData.ReadData
            m_Index = value(offset + TypeOffset)
            Select Case m_Index

                Case 0
                    CalendarEntry = DataManager.Instance.GetObjectInstance(Of CalendarEntry)(value, offset + CalendarEntryOffset)
                    CalendarReference = Nothing

                Case 1
                    Dim Id As UInteger = CUInt(Convert.ToObject(value, offset + CalendarEntryOffset, Braretix.[Shared].Tools.Endianness.BigEndian, ScheduleType.UnsignedInteger))
                    CalendarReference = DataManager.Instance.GetObjectInstance(Of CalendarReference)(Id, "")

            End Select
        End Sub

        ''' <summary>
        ''' Chooses the form by whether CalendarReference is set, not by m_Index. For example, a
        ''' period with both set writes type byte 1 and the reference. Without a reference, the
        ''' CalendarEntry getter supplies a wildcard entry if none exists.
        ''' </summary>
        Public Sub WriteData(ByRef value As Byte(), ByVal offset As Integer) Implements IBinaryData.WriteData
            If Not CalendarReference Is Nothing Then
                value(TypeOffset + offset) = ObjectIdentifierType
                CalendarReference.WriteData(value, CalendarEntryOffset + offset)
            Else
                value(TypeOffset + offset) = CalendarEntryType
                CalendarEntry.WriteData(value, CalendarEntryOffset + offset)
            End If
        End Sub

        ''' <summary>
        ''' True when the array is non-null and holds Length bytes from offset; for example, offset
        ''' 4 needs at least 14 bytes.
        ''' </summary>
        Protected Function IsArrayCompatible(ByVal value As Byte(), ByVal offset As Integer) As Boolean
            Return Not value Is Nothing AndAlso Not value.Length < (Length + offset)
        End Function

#End Region

        ''' <summary>
        ''' An entry is valid when its own IsValidData passes. A reference is valid when DataManager
        ''' reports that the calendar exists, queried with InstanceId minus one, so instance 3
        ''' checks 2. Any other m_Index yields False.
        ''' </summary>
        Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
            Select Case m_Index
                Case CalendarEntryType
                    Return Not CalendarEntry Is Nothing AndAlso CalendarEntry.IsValidData()

                Case ObjectIdentifierType
                    Return Not CalendarReference Is Nothing AndAlso DataManager.Instance.CalendarExists((CalendarReference.InstanceId - 1))

            End Select
            Return False
        End Function

#Region "XmlData"

        ''' <summary>
        ''' Writes nothing when m_Index is neither form. Otherwise the element carries a DataType
        ''' attribute and either a CalendarReference child with Value and Name attributes or a
        ''' nested CalendarEntry element; ReadXml expects exactly this shape.
        ''' </summary>
        Public Sub WriteXml(ByVal writer As XmlWriter, ByVal name As String) Implements IBinaryData.WriteXml
            Select Case m_Index
                Case CalendarEntryType, ObjectIdentifierType
                    writer.WriteStartElement(name)

                    If Not CalendarReference Is Nothing Then
                        Text.WriteXmlAttribute(writer, "DataType", CStr(ObjectIdentifierType))
                        writer.WriteStartElement("CalendarReference")
                        Text.WriteXmlAttribute(writer, "Value", CStr(CalendarReference.InstanceId))
                        Text.WriteXmlAttribute(writer, "Name", CalendarReference.Name)
                        writer.WriteEndElement()
                    Else
                        Text.WriteXmlAttribute(writer, "DataType", CStr(CalendarEntryType))
                        CalendarEntry.WriteXml(writer, "CalendarEntry")
                    End If

                    writer.WriteEndElement()

            End Select
        End Sub

        ''' <summary>
        ''' Any DataType other than CalendarEntryType is read as a reference. The entry path starts
        ''' from a fresh wildcard entry before its ReadXml fills it, and clears the reference so
        ''' WriteData and WriteXml pick the entry.
        ''' </summary>
        Public Sub ReadXml(ByVal root As XmlElement) Implements IBinaryData.ReadXml
            Dim element As XmlElement

            m_Index = System.Convert.ToInt32(Text.ReadXmlAttribute(root, "DataType"))

            If m_Index = CalendarEntryType Then
                CalendarEntry = DataManager.Instance.GetObjectInstance(Of CalendarEntry)(StaticMonthMenu.Any, StaticWeekMenu.Any, StaticWeekDayMenu.Any)
                CalendarEntry.ReadXml(CType(root.SelectSingleNode("CalendarEntry"), XmlElement))
                CalendarReference = Nothing
            Else
                element = CType(root.SelectSingleNode("CalendarReference"), XmlElement)
                CalendarReference = DataManager.Instance.GetObjectInstance(Of CalendarReference)(System.Convert.ToUInt32(Text.ReadXmlAttribute(element, "Value")), Text.ReadXmlAttribute(element, "Name"))
            End If
        End Sub

#End Region
        Public Overrides Function ToString() As String
            Dim Value As String = String.Empty

            If Not CalendarReference Is Nothing Then
                Value = String.Format("[{0}]", "Calendar Reference")
            Else
                Value = String.Format("[{0}]", CalendarEntry.ToString())
            End If

            Return String.Format("{0}: {1}", TypeName(Me), Value)
        End Function

        ''' <summary>
        ''' Throws ScheduleException when DataManager does not find the referenced calendar, using
        ''' the same InstanceId-minus-one lookup as IsValidData. For an inline entry it defers to
        ''' the entry's own CheckError.
        ''' </summary>
        Public Sub CheckError()
            ' Verify Error
            If CalendarReference Is Nothing Then
                CalendarEntry.CheckError()
            Else
                If Not DataManager.Instance.CalendarExists((CalendarReference.InstanceId - 1)) Then
                    Throw New ScheduleException(String.Format("Invalid calendar reference number error"))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Empty only when there is no reference and the entry is missing or itself empty; any
        ''' reference counts as content.
        ''' </summary>
        Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
            If (CalendarEntry Is Nothing OrElse CalendarEntry.IsEmpty()) AndAlso CalendarReference Is Nothing Then
                Return True
            End If
            Return False
        End Function

    End Class

End Namespace
