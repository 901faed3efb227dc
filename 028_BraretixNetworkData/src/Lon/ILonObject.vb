Namespace Lon
    ''' <summary>
    ''' The base for LON objects. It adds the programmatic name to INetworkObject.
    ''' </summary>
    Public Interface ILonObject
        Inherits INetworkObject
#Region "Properties"
        ''' <summary>
        ''' Gets the programmatic name.
        ''' </summary>
        ReadOnly Property ProgrammaticName As String

#End Region

#Region "Methods"
        ''' <summary>
        ''' Gets the first object found from this object by the query path.
        ''' </summary>
        Function GetObjectFromQuery(query As String, caseSensitive As Boolean) As INetworkObject

#End Region


    End Interface
End Namespace
