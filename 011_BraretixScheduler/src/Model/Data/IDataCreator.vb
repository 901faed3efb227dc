Imports Braretix.Scheduler.Model.Bacnet
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data
Imports System.Xml
Imports Braretix.Shared.Properties
Namespace Model.Data

    ''' <summary>
    ''' Supplies the calendars and schedules of one data source, together with the device access
    ''' they need. This covers reading time values from XML, and reading or writing raw byte arrays
    ''' at an offset. It also checks whether the device is online, where fresh forces a new check,
    ''' and whether a referenced calendar index exists. DateFormat and SpecialDayDate are read-write
    ''' state held by the implementation, and OnlineOperation tells callers whether the current
    ''' operation runs against a live device.
    ''' </summary>
    Public Interface IDataCreator
        ''' <summary>
        ''' Gets the list of <see cref="Calendar" />
        ''' </summary>
        ReadOnly Property Calendars() As Calendars


        ''' <summary>
        ''' Gets the list of <see cref="Schedule" />
        ''' </summary>
        ReadOnly Property Schedules() As Schedules


        ''' <summary>
        ''' Reads the timevalue of the schedule.
        ''' </summary>
        Sub ReadTimeValues(ByVal owner As Schedule, ByVal root As System.Xml.XmlElement, ByVal items As ObjectPropertyCollection(Of Braretix.Network.Data.Bacnet.TimeValue))


        ''' <summary>
        ''' Gets the name of tha atribute which holds the numeric value.
        ''' </summary>
        ''' <returns>the name of tha atribute which holds the numeric value</returns>
        Function GetAtributeNumericValueName() As String

        ''' <summary>
        ''' Check if the device is online and if the connection is still active.
        ''' </summary>
        ''' <param name="fresh">true to force check</param>
        ''' <returns>true if device is onilne otherwise false.</returns>
        Function IsDeviceOnline(ByVal fresh As Boolean) As Boolean


        ''' <summary>
        ''' Gets or sets the date format.
        ''' </summary>
        ''' <value>The date format.</value>
        Property DateFormat() As String

        ''' <summary>
        ''' Gets or sets the special day date.
        ''' </summary>
        ''' <value>The special day date.</value>
        Property SpecialDayDate() As Date

        ''' <summary>
        ''' Reads a binary array from the device.
        ''' </summary>
        ''' <param name="offset">offset to read from</param>
        ''' <param name="length">number of bytes to read</param>
        Function ReadBinaryArrayFromDevice(ByVal offset As Integer, ByVal length As Integer) As Byte()

        ''' <summary>
        ''' Writes a binary array to the device.
        ''' </summary>
        ''' <param name="value">data to write</param>
        ''' <param name="offset">offset to write to</param>
        Sub WriteBinaryArrayToDevice(ByVal value() As Byte, ByVal offset As Integer)

        ''' <summary>
        ''' indicates if the current operations is done with online mode. 
        ''' </summary>
        ''' <value>True if the current operations is done with online mode otherwise false.</value>
        ReadOnly Property OnlineOperation() As Boolean

        ''' <summary>
        ''' Checks of the calendar with the specified index is a referenced calendar.
        ''' </summary>
        Function CalendarExists(ByVal index As Integer) As Boolean

        ''' <summary>
        ''' Sets the resource references.
        ''' </summary>
        Sub SetResourceReferences(ByVal list As List(Of Braretix.Gpl.Model.Configuration.ResourceUsageInfo))

        ''' <summary>
        ''' Creates the platform's counterpart of T with the constructor taking args.
        ''' </summary>
        ''' <summary>
        ''' Gets the object dimensions of the device.
        ''' </summary>
        ReadOnly Property SchedulerDimension() As SchedulerDimension

        ''' <summary>
        ''' Gets or sets the device.
        ''' </summary>
        Property Device() As IDevice

        Function GetObjectInstance(Of T)(ByVal ParamArray args() As Object) As T

    End Interface

End Namespace
