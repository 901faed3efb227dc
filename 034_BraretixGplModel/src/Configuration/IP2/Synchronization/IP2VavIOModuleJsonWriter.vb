Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
	''' <summary>
	''' Serves three VAV resource types. Because ShouldWriteProperty is always False, only what the
	''' base writes outside object properties reaches the JSON.
	''' </summary>
	Public Class IP2VavIOModuleJsonWriter
		Inherits IPResourceJsonWriter

#Region "Methods"

#Region "CanWrite()"

		''' <summary>
		''' Determines whether this class can write the json content associated with a type.
		''' </summary>
		''' <param name="objectType">The type to test for writing JSON compatibility.</param>
		''' <returns><c>true</c> if this type can be serialized as JSON; otherwise <c>false</c>.</returns>
		Public Overrides Function CanWrite(objectType As System.Type) As Boolean
			Return GetType(IP2VavActuatorCommandResource).IsAssignableFrom(objectType) _
				OrElse GetType(IP2VavActuatorPositionResource).IsAssignableFrom(objectType) _
				OrElse GetType(IP2VavDiffPressureResource).IsAssignableFrom(objectType)
		End Function

#End Region

#Region "ShouldWriteProperty()"

		''' <summary>
		''' Returns False for every property, so no ObjectProperty is written.
		''' </summary>
		Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
			Return False
		End Function

#End Region

#Region "WriteDescriptionToJObject()"

		''' <summary>
		''' Left empty so no description is written for these resources.
		''' </summary>
		Protected Overrides Sub WriteDescriptionToJObject(node As Newtonsoft.Json.Linq.JContainer)


		End Sub

#End Region

#End Region

	End Class
End Namespace
