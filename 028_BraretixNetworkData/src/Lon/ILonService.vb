Imports Braretix.Network.Data.Lon.Drf

Namespace Lon
    ''' <summary>
    ''' Represents a LonSupply.
    ''' </summary>
    Public Interface ILonService
        Inherits Services.IService

#Region "Properties"
        ''' <summary>
        ''' Gets the program identifier of the device.
        ''' </summary>
        ReadOnly Property ProgramId As ProgramIdInfo
        ''' <summary>
        ''' Gets the state of the device.
        ''' </summary>
        ReadOnly Property State As DeviceState
        ''' <summary>
        ''' Gets the LonMark objects of the device.
        ''' </summary>
        ReadOnly Property LonMarkObjects As GenericNetworkObjectCollection(Of ILonMarkObject)
#End Region

#Region "Events"
        ''' <summary>
        ''' Raised when the state of the device behind this service changes.
        ''' </summary>
        Event DeviceStateChanged(sender As Object, e As DeviceStateChangedEventArgs)
#End Region

#Region "Methods"
        ''' <summary>
        ''' Gets the first object found from the device by the query path.
        ''' </summary>
        Function GetObjectFromQuery(query As String, caseSensitive As Boolean) As INetworkObject
        ''' <summary>
        ''' Writes the content of a Ftp file to the current device.
        ''' </summary>
        ''' <param name="transfer">The file transfer object representing the 
        ''' file to write.</param>
        Sub WriteFtpFile(transfer As FileTransfer)
        ''' <summary>
        ''' Writes the content of a Ftp file to the current device.
        ''' </summary>
        ''' <param name="fileIndex">The index of the file to write.</param>
        ''' <param name="startPosition">The starting position in the file.</param>
        ''' <param name="data">The data to write.</param>
        Sub WriteFtpFile(fileIndex As Integer, startPosition As Integer, data As Byte())

        ''' <summary>
        ''' Reads the content of a Ftp file to the current device.
        ''' </summary>
        ''' <param name="transfer">The file transfer object representing the 
        ''' file to read.</param>
        Sub ReadFtpFile(transfer As FileTransfer)

        ''' <summary>
        ''' Reads the content of a Ftp file to the current device.
        ''' </summary>
        ''' <param name="fileIndex">The index of the file to read.</param>
        ''' <param name="startPosition">The starting position in the file.</param>
        ''' <param name="length">The number of bytes to read.</param>
        Function ReadFtpFile(fileIndex As Integer, startPosition As Integer, length As Integer) As Byte()

        ''' <summary>
        ''' Sends an explicit message to the device.
        ''' </summary>
        ''' <param name="message">The message to send.</param>
        ''' <param name="retryCount">The number of times to retry.</param>
        ''' <param name="retryTimer">The timer in milliseconds between retries.</param>
        ''' <returns>The explicit message.</returns>
        Function SendMessage(message As ExplicitMessage, retryCount As Integer, retryTimer As Integer) As ExplicitMessage
        ''' <summary>
        ''' Asks the device for its state again.
        ''' </summary>
        Sub RefreshState()

        ''' <summary>
        ''' Retrieves the date and time of the device.
        ''' </summary>
        ''' <returns>The date and time of the device.</returns>
        Function GetDateTime() As DateTime

        ''' <summary>
        ''' Sets the current device date and time.
        ''' </summary>
        ''' <param name="currentDate">The date to set.</param>
        Sub SetDateTime(currentDate As DateTime)

        ''' <summary>
        ''' Creates a <c>MultipleConfigurationPropertyManager</c>.
        ''' </summary>
        ''' <returns>A new <c>MultipleConfigurationPropertyManager</c>.</returns>
        Function CreateMultipleConfigurationPropertyManager() As MultipleConfigurationPropertyManager
        ''' <summary>
        ''' Creates a message tag monitor.
        ''' </summary>
        ''' <param name="messageTagName">Messsage tag name.</param>
        ''' <param name="messageCode">Message code.</param>
        ''' <returns>A <see cref="MessageTagMonitor"/> instance.</returns>
        Function CreateMessageTagMonitor(messageTagName As String, messageCode As Integer) As MessageTagMonitor

        ''' <summary>
        ''' Resets the device.
        ''' </summary>
        Sub Reset()

        ''' <summary>
        ''' Indicates wether the feature is supported by the server or not.
        ''' </summary>
        ''' <param name="feature">The feature.</param>
        ''' <returns>True if the feature is supported, false otherwise.</returns>
        Function IsFeatureSupported(feature As ServerFeature) As Boolean
#End Region
    End Interface
End Namespace
