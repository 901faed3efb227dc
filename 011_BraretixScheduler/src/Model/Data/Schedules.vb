' Holds the scheduler's schedules keyed by an integer and maps them to a fixed-size binary image
' and to XML through the IBinaryData contract. In the binary image, each schedule sits at its
' number times the per-schedule length taken from DataManager's scheduler dimension. Reading
' binary or XML only updates schedules already in the dictionary and never adds new ones. Checksum
' handling gathers four bytes per schedule in enumeration order, hashes that block, and can copy
' the per-schedule checksums into caller buffers.
Option Strict On
Option Explicit On
Option Infer On

#Region "Imports"

Imports System.Xml
Imports Braretix.Scheduler.Model
Imports Braretix.Scheduler.Model.Enumeration
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.Utils

Imports NLog

#End Region

Namespace Model.Data

    Public Class Schedules
        Inherits Dictionary(Of Int32, Schedule)
        Implements IBinaryData

        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Model)

        Private m_DatabaseLoaded As Boolean = False
        Private m_FlashLoaded As Boolean = False

        ''' <summary>
        ''' Both are computed by CalculateCrc32 over the concatenated per-schedule checksums.
        ''' </summary>
        Private m_BinaryCrc32, m_XmlCrc32 As Byte()

        Public Property XmlCrc32 As Byte()
            Get
                Return m_XmlCrc32
            End Get
            Protected Set
                m_XmlCrc32 = Value
            End Set
        End Property

        Public Property BinaryCrc32 As Byte()
            Get
                Return m_BinaryCrc32
            End Get
            Protected Set
                m_BinaryCrc32 = Value
            End Set
        End Property

        Public Property DatabaseLoaded As Boolean
            Get
                Return m_DatabaseLoaded
            End Get
            Set
                m_DatabaseLoaded = Value
            End Set
        End Property

        Public Property FlashLoaded As Boolean
            Get
                Return m_FlashLoaded
            End Get
            Set
                m_FlashLoaded = Value
            End Set
        End Property

        Public Function GetBuffer() As Byte() Implements IBinaryData.GetBuffer
            ' The buffer is pre-filled with 0xFF, so bytes that no schedule writes keep that
            ' value.
            Dim result As Byte() = Tool.Array.GetArrayInitializedByValue(Of Byte)(Length, &HFF)

            WriteData(result, 0)

            Return result
        End Function

        Public Function IsValidData() As Boolean Implements IBinaryData.IsValidData
            'not necessary
            Return True
        End Function

        Public ReadOnly Property Length As Integer Implements IBinaryData.Length
            Get
                Return CInt(DataManager.Instance.SchedulerDimension.SchedulesLength)
            End Get
        End Property

        Public Sub ReadData(value As Byte(), offset As Integer) Implements IBinaryData.ReadData
            ' Positions come from each schedule's Index here, while WriteData uses the dictionary
            ' key, so the two layouts agree only when key and Index are equal.
            For Each currentSchedule As Schedule In Values
                ' Week entries and special-day events are cleared first, so the binary content
                ' replaces the old entries rather than adding to them.
                currentSchedule.WeekSchedule.Clear()
                currentSchedule.SpecialDayEvents.Clear()

                If Logger.IsDebugEnabled Then Logger.Debug($"Read {currentSchedule.Name} ({currentSchedule.Index})")

                currentSchedule.ReadData(value, CInt(offset + (currentSchedule.Index * DataManager.Instance.SchedulerDimension.ScheduleLength)))
            Next
        End Sub

        Public Sub ReadXml(root As XmlElement) Implements IBinaryData.ReadXml
            ' A Schedule element whose Index matches no key is skipped without notice.
            For Each scheduleXmlElement As XmlElement In root.SelectNodes("Schedule")
                If ContainsKey(Convert.ToInt32(Text.ReadXmlAttribute(scheduleXmlElement, "Index"))) Then
                    Dim currentSchedule As Schedule = Me(Convert.ToInt32(Text.ReadXmlAttribute(scheduleXmlElement, "Index")))
                    ' The old name is kept so that a rename coming from XML raises a change
                    ' notification carrying both the new and the old value.
                    Dim scheduleName = currentSchedule.Name

                    currentSchedule.ReadXml(scheduleXmlElement)

                    If Not scheduleName.Equals(currentSchedule.Name) Then
                        currentSchedule.OnPropertyChanged(currentSchedule.Name, scheduleName, NameOf(currentSchedule.Name))
                    End If
                End If
            Next
        End Sub

        Public Sub WriteData(ByRef value As Byte(), offset As Integer) Implements IBinaryData.WriteData
            For Each id As Integer In Keys
                ' For example, key 3 with a schedule length of 100 and offset 0 writes at byte
                ' 300.
                Me(id).WriteData(value, CInt(id * DataManager.Instance.SchedulerDimension.ScheduleLength + offset))
            Next
        End Sub

        Public Sub WriteXml(writer As XmlWriter, name As String) Implements IBinaryData.WriteXml
            writer.WriteStartElement(name)

            For Each currentSchedule As Schedule In Values
                currentSchedule.WriteXml(writer, "Schedule")
            Next

            writer.WriteEndElement()
        End Sub

        Public Function ToXml() As String
            Dim buf As New System.Text.StringBuilder

            ' Disposing the writer at the end of Using flushes it into the StringBuilder before
            ' ToString is called.
            Using writer As XmlWriter = Text.GetXmlWriter(buf)
                WriteXml(writer, NameOf(Schedules))
            End Using

            Return buf.ToString
        End Function

        Public Sub CalculateCrc32(binaryValue As Byte(), xmlValue As Byte(), offset As Integer)
            ' Its size comes from GetSchedulesRcr32Length. Each schedule writes four bytes at
            ' customOffset, so the third one fills bytes 8 to 11.
            Dim binaryScheduleData(DataManager.Instance.SchedulerDimension.GetSchedulesRcr32Length - 1) As Byte
            Dim xmlScheduleData(binaryScheduleData.Length - 1) As Byte

            Dim customOffset As Integer = 0

            For Each currentSchedule As Schedule In Values
                currentSchedule.CalculateCrc32(binaryScheduleData, xmlScheduleData, customOffset)

                customOffset += 4
            Next

            ' Both overall checksums are taken over the whole collected block, then the raw
            ' per-schedule bytes are copied to the callers at the same offset.
            BinaryCrc32 = Text.GetCrc32(binaryScheduleData)
            XmlCrc32 = Text.GetCrc32(xmlScheduleData)

            System.Array.Copy(binaryScheduleData, 0, binaryValue, offset, binaryScheduleData.Length)
            System.Array.Copy(xmlScheduleData, 0, xmlValue, offset, xmlScheduleData.Length)
        End Sub

        ''' <summary>
        ''' This relies on each schedule's checksums from an earlier CalculateCrc32. It walks Values
        ''' in the same order, so every four-byte slot matches the layout CalculateCrc32 produced.
        ''' </summary>
        Public Sub CopyCrc32(value As Byte(), offset As Integer, binary As Boolean)
            Dim customOffset As Integer = offset

            If binary Then
                For Each currentSchedule As Schedule In Values
                    System.Array.Copy(currentSchedule.BinaryCrc32, 0, value, customOffset, 4)

                    customOffset += 4
                Next
            Else
                For Each currentSchedule As Schedule In Values
                    System.Array.Copy(currentSchedule.XmlCrc32, 0, value, customOffset, 4)

                    customOffset += 4
                Next
            End If

        End Sub

        ''' <summary>
        ''' An empty dictionary also counts as empty.
        ''' </summary>
        Public Function IsEmpty() As Boolean Implements IBinaryData.IsEmpty
            For Each currentSchedule As Schedule In Values
                If Not currentSchedule.IsEmpty Then Return False
            Next

            Return True
        End Function

    End Class

End Namespace
