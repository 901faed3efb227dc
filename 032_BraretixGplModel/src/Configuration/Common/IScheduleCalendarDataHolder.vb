Namespace Configuration.Common
    ''' <summary>
    ''' Holds Schedule and Calendar Xmls and contains various functions used in configuration managers
    ''' to manipulate them
    ''' </summary>
    ''' <remarks>The implementation of this interface should only be achieved once in Studio, using ModbusDatabase class</remarks>
    Public Interface IScheduleCalendarDataHolder

        ''' <summary>
        ''' Read schedule or calendar Xml from ModbusDatabase based on its key
        ''' </summary>
        ''' <param name="name">The schedule or calendar key</param>
        ''' <returns>The schedule or calendar Xml from the project Modbus database</returns>
        Function ReadXmlFromDatabase(name As String) As String

        ''' <summary>
        ''' Write schedule or calendar Xml to ModbusDatabase based on its key
        ''' </summary>
        ''' <param name="xml">The schedule or calendar Xml</param>
        ''' <param name="name">The schedule or calendar key</param>
        Sub WriteXmlToDatabase(xml As String, name As String)

        ''' <summary>
        ''' Determines if the given value is present in the ModbusDatabase dictionary as the key or not.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns></returns>
        Function IsDeviceDatabaseContains(key As String) As Boolean

        ''' <summary>
        ''' Removes the given name from the ModbusDatabase
        ''' </summary>
        ''' <remarks>
        ''' When calling this function, do not forget to update the resources!
        ''' </remarks>
        ''' <param name="name"></param>
        Sub RemoveDatabase(name As String)

        ''' <summary>
        ''' Gets the names of schedules in the project Modbus Database
        ''' </summary>
        Function GetScheduleNames() As Dictionary(Of Integer, String)

        ''' <summary>
        ''' Gets the names of calendars in the project Modbus Database
        ''' </summary>
        Function GetCalendarNames() As Dictionary(Of Integer, String)

        ''' <summary>
        ''' Checkes if Schedule exists in ModubusDatabase base on object property bac object index.
        ''' </summary>
        Function ScheduleExists(index As Integer) As Boolean

        ''' <summary>
        ''' Checks if Calendar exists in ModbusDatabase based on schedule index array of bac object.
        ''' </summary>
        Function CalendarExists(index As Integer) As Boolean

    End Interface
End Namespace
