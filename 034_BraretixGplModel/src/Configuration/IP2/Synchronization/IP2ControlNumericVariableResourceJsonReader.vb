' Reads an IP2ControlNumericVariableResource from JSON on top of
' AdvancedConfigurableResourceJsonReader, with attributes supplied by
' IP2ControlNumericVariableResourceJsonAttributeProvider. The format is not taken from the JSON
' but derived from the resource's ObjectUnit value. ShouldReadFormat allows this only when the
' resource has no format yet or already has an EngineeringUnitsFormat.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
	<ObjectAttributeProvider(GetType(IP2ControlNumericVariableResourceJsonAttributeProvider))>
	Public Class IP2ControlNumericVariableResourceJsonReader
		Inherits AdvancedConfigurableResourceJsonReader

#Region "Constructor(s)"
		Public Sub New()

		End Sub
#End Region

#Region "Property(ies)"
		Public Shadows Property ObjectToRead As IP2ControlNumericVariableResource
			Get
				Return DirectCast(MyBase.ObjectToRead, IP2ControlNumericVariableResource)
			End Get

			Set(value As IP2ControlNumericVariableResource)
				MyBase.ObjectToRead = value
			End Set
		End Property
#End Region

#Region "Method(s)"
		Public Overrides Function CanRead(objectType As Type) As Boolean
			Return GetType(IP2ControlNumericVariableResource).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)
			' rootNode is ignored, so ObjectUnit must not be Nothing when this runs.
			ReadFormatFromObjectUnit(ObjectToRead.ObjectUnit.Value)
		End Sub

		Protected Overrides Function ShouldReadFormat() As Boolean
			Return ObjectToRead.ResourceFormat Is Nothing OrElse TypeOf ObjectToRead.ResourceFormat Is EngineeringUnitsFormat
		End Function
#End Region
	End Class
End Namespace
