Imports Braretix.Scheduler.UI.Enums

Namespace Model.Data


    ''' <summary>
    ''' Represents the interface of the scheduler binary object.
    ''' </summary>
    Public Interface ISchedulerBinaryObject
        Inherits IBinaryData

        ''' <summary>
        ''' Gets the type of devices which represents the type of entity can handle this object (Calendar or schedule).
        ''' </summary>
        ''' <value>The type of the object.</value>
        ReadOnly Property ObjectType() As ControlType

        ''' <summary>
        ''' Gets the index of the object in its collection.
        ''' </summary>
        ReadOnly Property Index() As Integer

        ''' <summary>
        ''' Gets the CRC32 of the binary and of the xml representation.
        ''' </summary>
        ReadOnly Property BinaryCrc32() As Byte()
        ReadOnly Property XmlCrc32() As Byte()

        ''' <summary>
        ''' Returns the xml representation of object.
        ''' </summary>
        ''' <param name="withVersion">Specifies of the version should be included or not.</param>
        Function ToXml(ByVal withVersion As Boolean) As String

        ''' <summary>
        ''' Loads the binary data from the xml.
        ''' </summary>
        ''' <param name="xml">The XML.</param>
        ''' <param name="withoutname">Specifies if name includes in xml</param>
        Sub LoadXml(ByVal xml As String, ByVal withoutname As Boolean, ByVal withException As Boolean)

        ''' <summary>
        ''' Checks for inconsistency in the <see cref="ControlType.Schedule" /> data.
        ''' </summary>
        Sub CheckError()

        ''' <summary>
        ''' Clears all data
        ''' </summary>
        Sub Clear()
    End Interface

End Namespace
