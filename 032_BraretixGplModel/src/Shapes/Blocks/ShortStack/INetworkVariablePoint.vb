Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon

Namespace Shapes.Blocks.ShortStack
	''' <summary>
	''' Provides access to network variable data from block ports.
	''' </summary>
	Public Interface INetworkVariablePoint
		''' <summary>
		''' Gets all short stack points available on the block.
		''' </summary>
		''' <returns>List of all short stack points on the block on which the method is called.</returns>
		Function GetAllPoints() As List(Of IPort)

		''' <summary>
		''' Gets the name of the provided port.
		''' </summary>
		''' <param name="port">Port for which to get the name.</param>
		''' <returns>Name of the provided port.</returns>
		Function GetPointName(ByVal port As IPort) As String

		''' <summary>
		''' Gets the name of the compound field represented by the provided port.
		''' </summary>
		''' <param name="port">Port for which to get the compound field name.</param>
		''' <returns>Name of the provided compound field</returns>
		Function GetFieldName(ByVal port As IPort) As String

		''' <summary>
		''' Gets the lon type format of the provided port.
		''' </summary>
		''' <param name="port">Port for which to get the type format.</param>
		''' <returns>TypeFormatInfo of the provided port.</returns>
		Function GetPointType(ByVal port As IPort) As TypeFormatInfo

    ''' <summary>
    ''' Gets the network variable dta with the port represents.
    ''' </summary>
    ''' <param name="port">Port for which to get the network variable.</param>
    ''' <returns>The network variable the port represents.</returns>
    Function GetNetworkVariable(ByVal port As IPort) As INetworkVariable
	End Interface

End Namespace
