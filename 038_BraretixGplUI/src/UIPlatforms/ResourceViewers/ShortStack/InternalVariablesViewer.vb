' Lists internal variables with their number, name and value. On a full refresh, each row's value
' is read from the device with a private-transfer read and saved into the resource, and the Value
' column binds to that saved value.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Platforms.ShortStack

Namespace UIPlatforms.ResourceViewers.ShortStack
Public Class InternalVariablesViewer
	Inherits ResourceViewGrid

	Public Overrides ReadOnly Property ViewerName As String
		Get
			Return "Internal Variables"
		End Get
	End Property

	Protected Overrides Sub Initialize()
		Me.SupportedResourceTypes.Add(GetType(Braretix.Gpl.Model.Configuration.InternalVariableResource))

		Me.ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
		Me.ResourceGridColumns.Add(New NameGridColumn("Name", Me))
		Me.ResourceGridColumns.Add(New TextDataBoundGridColumn("Value", Me, "Value/Value"))
	End Sub

	Protected Overrides Sub OnBeforeRefresh(resourceWrappers As List(Of ResourceWrapper), refreshAll As Boolean)
		' Sends one request per row, in list order, and saves each result at once. A partial
		' refresh does nothing here.
		If refreshAll Then
			For Each wrapper As ResourceWrapper In resourceWrappers
				DirectCast(wrapper.Resource, InternalVariableResource).Value.Value = GetVariableValue(wrapper.Resource.Index)
				DirectCast(wrapper.Resource, InternalVariableResource).Value.Save()
			Next
		End If
	End Sub

	Protected Function GetVariableValue(index As Integer) As Single
		' New Byte(10) makes 11 bytes, because VB array bounds are inclusive. PutBytes writes the
		' index starting at offset 1.
		Dim request As Byte() = New Byte(10) {}
		request(0) = &H30
		BinaryConverter.PutBytes(index, request, 1)
		request(6) = &H0

		Dim response As Byte() = CType(Me.Application.DevicePlatform, ShortStackPlatform).SendPrivateTransferMessage(Braretix.Network.Data.Lon.ExplicitMessageType.Read, PrivateTransferService.ReadWriteMemoryElement, request)
		' With no response, or only an error code, 0 is returned and saved, which looks the same as a
		' real zero.
		If response IsNot Nothing AndAlso response.Length >= 7 + 4 Then
			' The Single is read from offset 7, so a response needs 7 leading bytes plus 4 value
			' bytes, 11 in all.
			Return BinaryConverter.ToSingle(response, 7)
		Else
			Return 0.0F
		End If
	End Function

End Class
End Namespace
