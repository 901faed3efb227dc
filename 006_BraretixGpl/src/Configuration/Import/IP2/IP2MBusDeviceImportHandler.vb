' Connects M-Bus device resources to the IP2 import flow. The handler names the resource type it
' produces, the import info type, and the request names "List" and "Read" that the base handler
' uses. The import info passes its key to the key-based base info and is filled from JSON by a
' reflection reader.
Namespace Configuration.Import.IP2
	Public Class IP2MBusDeviceImportHandler
		Inherits Model.Configuration.Import.IP2.IP2ResourceImportHandler

#Region " Properties "

		Public Overrides ReadOnly Property ImportedObjectType As Type
			Get
				Return GetType(Model.Configuration.IP2.MBus.IP2MBusDeviceResource)
			End Get
		End Property

		Public Overrides ReadOnly Property ImportInfoType As Type
			Get
				Return GetType(IP2MBusDeviceImportInfo)
			End Get
		End Property

		Protected Overrides ReadOnly Property ListRequestName As String
			Get
				Return "List"
			End Get
		End Property

		Protected Overrides ReadOnly Property ReadRequestName As String
			Get
				Return "Read"
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New(project As Model.Project)
			MyBase.New(project)
		End Sub

#End Region

	End Class


	<Braretix.Shared.ObjectRead.Json.ObjectJsonReader(GetType(IP2MBusDeviceImportInfoJsonReader))>
	Public Class IP2MBusDeviceImportInfo
		Inherits Model.Configuration.Import.KeyBasedResourceImportInfo
		Implements Braretix.Shared.ObjectRead.IReadableObject

#Region " Constructors "

		Public Sub New(ByVal key As String)
			MyBase.New(key)
		End Sub

#End Region

	End Class

	Public Class IP2MBusDeviceImportInfoJsonReader
		Inherits Braretix.Shared.ObjectRead.Json.GenericJsonReflectionReader(Of IP2MBusDeviceImportInfo)

		''' <summary>
		''' Each entry pairs "Name" with "key" and "Description" with "description" as string
		''' values. The list is built once per reader instance and returned unchanged by the
		''' property below.
		''' </summary>
		Private _PropertyReflectionReadInfos As New List(Of Braretix.Shared.ObjectRead.Json.IJsonProperyReflectionReadInfo) From {
			New Braretix.Shared.ObjectRead.Json.JsonProperyReflectionReadInfo(Of String)("Name", "key"),
			New Braretix.Shared.ObjectRead.Json.JsonProperyReflectionReadInfo(Of String)("Description", "description")
		}

		Protected Overrides ReadOnly Property PropertyReflectionReadInfos As System.Collections.Generic.List(Of Braretix.Shared.ObjectRead.Json.IJsonProperyReflectionReadInfo)
			Get
				Return _PropertyReflectionReadInfos
			End Get
		End Property

	End Class

End Namespace
