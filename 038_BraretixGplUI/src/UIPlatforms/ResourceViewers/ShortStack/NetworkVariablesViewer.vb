' Lists ShortStack network variable inputs and outputs with number, name, description, type, mode,
' format and a live present value. Type and Format text come from the resource's
' INetworkVariableChangeableType. Present Value reads the first network variable of that interface
' and formats it only when the value converts to Single. OnBeforeRefresh is left empty, so nothing
' is read from the device before a refresh.
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms.ShortStack

Namespace UIPlatforms.ResourceViewers.ShortStack
Public Class NetworkVariablesViewer
	Inherits ResourceViewGrid

	Public Overrides ReadOnly Property ViewerName As String
		Get
			Return "Network Variables"
		End Get
	End Property

	Protected Overrides Sub Initialize()
		Me.SupportedResourceTypes.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNetworkVariableInputResource))
		Me.SupportedResourceTypes.Add(GetType(Braretix.Gpl.Model.Configuration.ShortStack.ShortStackNetworkVariableOutputResource))

		Me.ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
		Me.ResourceGridColumns.Add(New NameGridColumn("Name", Me, "Name"))
		Me.ResourceGridColumns.Add(New DescriptionGridColumn("Description", Me, "Description"))
		Me.ResourceGridColumns.Add(New CustomTextGridColumn("Type",
			Me,
			"Type",
			AddressOf OnGetNvType,
			Nothing))
		
		Me.ResourceGridColumns.Add(New TextDataBoundGridColumn("Mode",
			Me,
			"Mode/Value",
			"Mode",
			DataBoundQueryType.UseResource,
			False,
			String.Empty))
		
		Me.ResourcePropertyNamesNetworkUpdate.Add("MemoryValue")

		' Create a custom at-runtime non-added column to the grid
		Dim presentValueColumn As New CustomTextGridColumn("PresentValue",
			Me,
			"Present Value",
			AddressOf OnGetPresentValue,
			Nothing)
		' The value comes from the device, so this column is hidden until added and not redrawn on
		' each property change.
		presentValueColumn.AutoDisplayWhenAdded = False
		presentValueColumn.RefreshOnPropertyChange = False
		Me.ResourceGridColumns.Add(presentValueColumn)

		Me.ResourceGridColumns.Add(New CustomTextGridColumn("Format",
			Me,
			"Format",
			AddressOf OnGetFormat,
			Nothing))

	End Sub

	''' <summary>
	''' Empty on purpose: no variables are refreshed before the grid refreshes.
	''' </summary>
	Protected Overrides Sub OnBeforeRefresh(resourceWrappers As List(Of ResourceWrapper), refreshAll As Boolean)
	End Sub

	''' <summary>
	''' Returns "Device is offline" while offline. Otherwise a Nothing value is treated as an empty
	''' string. Strings are parsed with TryParse, and other values are converted with ChangeType.
	''' The raw value is returned when conversion fails or no format is set. Example: "12.5" with a
	''' format gives formatted text, while "abc" is shown as "abc".
	''' </summary>
	Private Function OnGetPresentValue(resourceWrapper As ResourceWrapper) As Object
		If Not Me.Application.DevicePlatform.DeviceIsOnline Then
			Return "Device is offline"
		End If
		Dim value As Single

		Try
			Dim val As Object = CType(CType(resourceWrapper.Resource, INetworkVariableChangeableType).GetNetworkVariables(0), Braretix.Network.Data.Lon.ILonDataObject).Value
			If val Is Nothing Then
				val = String.Empty
			End If

			Dim convertResult As Boolean = True

			Try
				If TypeOf val Is String Then
					convertResult = Single.TryParse(CType(val, String), value)
				Else
					' ChangeType returns Object, which is narrowed to Single here. An
					' InvalidCastException is not caught by this inner handler; the outer handler
					' catches it and shows its message.
					value = Convert.ChangeType(val, GetType(Single))
				End If
			Catch ex As FormatException
				convertResult = False
			End Try

			If Not convertResult OrElse resourceWrapper.Resource.ResourceFormat Is Nothing Then
				Return val
			Else
				Return resourceWrapper.Resource.ResourceFormat.GetFormattedText(value, Me.Application.ProjectManager.Project)
			End If
		Catch ex As Exception
			Return ex.Message
		End Try
	End Function

	Private Function OnGetFormat(resourceWrapper As ResourceWrapper) As Object
		' Throws, and so fails the cell, if the resource does not implement
		' INetworkVariableChangeableType. The same holds for OnGetNvType below.
		Return CType(resourceWrapper.Resource, INetworkVariableChangeableType).Format.ToString()
	End Function

	Private Function OnGetNvType(resourceWrapper As ResourceWrapper) As Object
		Return CType(resourceWrapper.Resource, INetworkVariableChangeableType).Type.ToString()
	End Function

End Class
End Namespace
