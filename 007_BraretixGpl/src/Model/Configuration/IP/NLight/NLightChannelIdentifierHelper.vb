' Builds nLight channel identifiers of the form GATEWAY-ZONE-CHANNEL-TYPE and detects identifiers
' whose gateway part is a wildcard. Both Format functions fill a private parts object and return
' its ToString, which gives an empty string when any part is missing. Every wildcard string comes
' from NLightChannelGatewayTypeHelper, which is queried for each gateway type value.
Namespace Model.Configuration.IP.NLight

	Public Class NLightChannelIdentifierHelper

		Public Shared Function FormatGlobalIdentifier(ByVal channelType As NLightChannelType, ByVal channelNumber As Integer) As String
			' A global identifier uses an all-zero gateway and zone 0, and ORs 16 into the channel
			' type's value. For example, a type value of 2 with channel 5 gives 00000000-0-5-18.
			Dim parts As New NLightChannelIdentifierParts() With {
			  .Gateway = "00000000",
			  .Zone = "0",
			  .Channel = channelNumber,
			  .Type = 16 Or channelType
			}

			Return parts.ToString()
		End Function

		Public Shared Function FormatLocalIdentifier(ByVal channelType As NLightChannelType, ByVal gatewayType As NLightChannelGatewayType, ByVal gatewayId As String, ByVal zoneId As Integer, ByVal channelNumber As UInteger, ByVal useWildcard As Boolean) As String
			Dim parts As New NLightChannelIdentifierParts() With {
			  .Gateway = gatewayId,
			  .Zone = zoneId,
			  .Channel = channelNumber,
			  .Type = 0 Or channelType
			}

			' The wildcard replaces gatewayId only when it is requested and the gateway type
			' supports it, so in that case a Nothing gatewayId still yields a non-empty
			' identifier.
			If ((useWildcard) AndAlso (NLightChannelGatewayTypeHelper.IsWildcardSupported(gatewayType))) Then
				parts.Gateway = NLightChannelGatewayTypeHelper.GetWildcard(gatewayType)
			End If

			Return parts.ToString()
		End Function

		Public Shared Function HasWildcard(ByVal identifier As String) As Boolean
			Return HasWildcard(identifier, Nothing)
		End Function

		''' <summary>
		''' Tries the wildcards in enum value order and reports the first one that prefixes the
		''' identifier. When none matches, wildcard keeps whatever value it had before.
		''' </summary>
		Public Shared Function HasWildcard(ByVal identifier As String, ByRef wildcard As String) As Boolean
			For Each item As String In GetSupportedWildcards()
				If (identifier.StartsWith(item)) Then
					wildcard = item
					Return True
				End If
			Next

			Return False
		End Function

		Public Shared Function GetSupportedWildcards() As List(Of String)
			Dim wildcards As New List(Of String)
			For Each item As NLightChannelGatewayType In [Enum].GetValues(GetType(NLightChannelGatewayType))
				Dim wildcard As String = NLightChannelGatewayTypeHelper.GetWildcard(item)

				If (Not String.IsNullOrEmpty(wildcard)) Then
					wildcards.Add(wildcard)
				End If
			Next

			Return wildcards
		End Function

		Private Class NLightChannelIdentifierParts

			Public Sub New()
				Me.Gateway = Nothing
				Me.Zone = Nothing
				Me.Channel = Nothing
				Me.Type = Nothing
			End Sub

			Public Property Gateway As Object
			Public Property Zone As Object
			Public Property Channel As Object
			Public Property Type As Object

			Public Sub Validate()
				If (Me.Gateway Is Nothing) Then
					Throw New ArgumentNullException("Expecting nLight channel's identifier `Gateway` part.")
				End If

				If (Me.Zone Is Nothing) Then
					Throw New ArgumentNullException("Expecting nLight channel's identifier `Zone` part.")
				End If

				If (Me.Channel Is Nothing) Then
					Throw New ArgumentNullException("Expecting nLight channel's identifier `Channel` part.")
				End If

				If (Me.Type Is Nothing) Then
					Throw New ArgumentNullException("Expecting nLight channel's identifier `Type` part.")
				End If
			End Sub

			''' <summary>
			''' If any part is missing, Validate throws, and the exception is turned into an empty
			''' string instead of reaching the caller.
			''' </summary>
			Public Overrides Function ToString() As String
				Try
					Me.Validate()
				Catch ex As Exception
					Return String.Empty
				End Try

				Return String.Format("{0}-{1}-{2}-{3}",
				Me.Gateway,
				Me.Zone,
				Me.Channel,
				Me.Type
				).ToUpperInvariant()
			End Function

		End Class

	End Class

End Namespace
