' Writes a SmartSense value as JSON, normally under a property keyed by its one-based index.
' ShouldWriteProperty filters what is written. Values the user cannot configure write only their
' name. Data source type and data source are never written, and access type is written only for
' RAM values. A virtual "type" property is always added after the base virtual properties.
Imports System.Linq
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Configuration.IP2.Synchronization.SmartSense

	<ObjectAttributeProvider(GetType(IP2SmartSenseValueJsonAttributeProvider))>
	Public MustInherit Class IP2SmartSenseValueJsonWriter
		Inherits IP2SmartSenseComponentEntityJsonWriter

		Public Shadows Property ObjectToWrite() As SmartSenseValue
			Get
				Return DirectCast(MyBase.ObjectToWrite, SmartSenseValue)
			End Get
			Set(ByVal value As SmartSenseValue)
				MyBase.ObjectToWrite = value
			End Set
		End Property

		Public Overrides Function CanWrite(objectType As Type) As Boolean
			Return GetType(SmartSenseValue).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Function InternalWriteToJToken(node As JToken, createContainerNode As Boolean) As JToken
			' The key is Index + 1, so the value at index 0 is written under "1"; this matches the
			' one-based global-values path used when reading bindings.
			Dim containerNode As JToken = If(createContainerNode, JsonTools.AppendProperty(node, ObjectToWrite.Index + 1), node)
			' False is passed so the base writer fills the node chosen here instead of creating a
			' second container.
			Return MyBase.InternalWriteToJToken(containerNode, False)
		End Function

		Protected Overrides Function ShouldWriteProperty(ByVal prop As ObjectProperty) As Boolean
			If Not MyBase.ShouldWriteProperty(prop) Then
				Return False
			End If

			' For values the user cannot configure, every property except Name is skipped.
			If Not ObjectToWrite.IsConfigurableByUser Then
				Return prop Is ObjectToWrite.Name
			End If

			Select Case True
				Case prop Is ObjectToWrite.DataSourceType
					Return False
				Case prop Is ObjectToWrite.DataSource
					Return False
				Case prop Is ObjectToWrite.AccessType
					' Access type should be written only for RAM values.
					Return ObjectToWrite.DataSourceType.Value = SmartSenseValueDataSourceType.RamValue

				Case Else
					Return True
			End Select
		End Function

		Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
			MyBase.WriteVirtualPropertiesToJObject(rootNode)
			' The type is written as the ToString text of ObjectToWrite.Type.
			JsonTools.WriteElementValueFromPath(rootNode, "type", ObjectToWrite.Type.ToString())
		End Sub
	End Class
End Namespace
