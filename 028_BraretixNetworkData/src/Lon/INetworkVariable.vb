Imports Braretix.Network.Data.Lon.Drf

Namespace Lon
    ''' <summary>
    ''' Represents a Network Variable.
    ''' </summary>
    Public Interface INetworkVariable
        Inherits ILonDataObject

#Region "Properties"
        ''' <summary>
        ''' Gets the type of the variable.
        ''' </summary>
        ReadOnly Property Type As TypeFormatInfo
        ''' <summary>
        ''' Gets the direction of the variable.
        ''' </summary>
        ReadOnly Property Direction As NetworkVariableDirection
        ''' <summary>
        ''' Gets the LonMark object that holds the variable.
        ''' </summary>
        ReadOnly Property LonMarkObject As ILonMarkObject
        ''' <summary>
        ''' Gets the index of the variable in the device.
        ''' </summary>
        ReadOnly Property Index As Integer
#End Region

#Region "Methods"
        ''' <summary>
        ''' Refreshes the type of this variable from the device.
        ''' </summary>
        Sub RefreshType()

        ''' <summary>
        ''' Changes the network variable type for a new one.
        ''' </summary>
        ''' <param name="newType">The new type to update.</param>
        Sub ChangeType(newType As TypeFormatInfo)
        ''' <summary>
        ''' Changes the network variable type for a new one.
        ''' </summary>
        ''' <param name="newType">The new type to update.</param>
        ''' <param name="writeSIData">Indicates if the SI data should be written.</param>
        Sub ChangeType(newType As TypeFormatInfo, writeSIData As Boolean)
        ''' <summary>
        ''' Changes the name of this network variable.
        ''' </summary>
        ''' <param name="name">The new name for this network variable.</param>
        Sub Rename(name As String)
        ''' <summary>
        ''' Changes the name of this network variable.
        ''' </summary>
        ''' <param name="name">The new name for this network variable.</param>
        ''' <param name="force">Indicates if the rename should be forced
        ''' even if the network variable is bound.</param>
        Sub Rename(name As String, force As Boolean)
        ''' <summary>
        ''' Gets all the Network Variables linked to this Network Variable
        ''' (via the hub). For the hub topology, all the Receivers in the hub are
        ''' returned.
        ''' </summary>
        ''' <param name="allowDuplicateSubnetNodeId">Set True to allow a device to appear twice
        ''' in the result list.
        ''' </param>
        ''' <returns>A collection of <see cref="NetworkVariableLink"/>.</returns>
        ''' <remarks>This only returns the local information on the device.	
        ''' This is only a partial implementation.
        ''' </remarks>
        Function GetHubList(allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
#End Region

    End Interface
End Namespace
