' Reads the SmartSense input part of a SmartSense object resource, narrowing the shared BACnet
' reading to what suits an analog or binary input. The object type decides whether the unit is
' read, where the display format comes from, and whether an existing format may be replaced.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization.SmartSense
	<ObjectAttributeProvider(GetType(IP2SmartSenseObjectResourceJsonAttributeProvider), "SmartSenseInput")>
	Public Class IP2SmartSenseObjectResourceSmartSenseInputJsonReader
		Inherits IP2ObjectResourceBacnetJsonReader

#Region "Public Properties"

		Public Overloads Property ObjectToRead As IP2SmartSenseObjectResource
			Get
				Return DirectCast(MyBase.ObjectToRead, IP2SmartSenseObjectResource)
			End Get
			Set(value As IP2SmartSenseObjectResource)
				MyBase.ObjectToRead = value
			End Set
		End Property

#End Region

#Region "Public Methods"

		Public Overrides Function CanRead(objectType As System.Type) As Boolean
			Return GetType(IP2SmartSenseObjectResource).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
			If Not MyBase.ShouldReadProperty(prop) Then
				Return False
			End If

			' The unit property is read only for analog inputs; every other property follows the
			' base decision.
			Select Case prop Is ObjectToRead.ObjectUnit
				Case True
					Return (ObjectToRead.ObjectType = Network.Data.Bacnet.ObjectType.AnalogInput)
				Case Else
					Return True
			End Select
		End Function

		Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)
			Select Case ObjectToRead.ObjectType
				Case ObjectType.AnalogInput
					ReadFormatFromObjectUnit(ObjectToRead.ObjectUnit.Value)
				Case ObjectType.BinaryInput
					' Binary inputs take their format from the true and false texts found under
					' "state-text".
					ReadFormatFromTrueAndFalseTexts(ReadTrueAndFalseTexts(rootNode))
			End Select
		End Sub

		Protected Overrides Function ReadTrueAndFalseTexts(node As JContainer) As Dictionary(Of Boolean, String)
			Return ReadTrueAndFalseTextsFromStateTexts(node, "state-text")
		End Function

		Protected Overrides Function ShouldReadFormat() As Boolean
			' With no format yet, reading is allowed. Otherwise analog inputs need an
			' engineering-units format and binary inputs a boolean or enum format; any other
			' object type gets false.
			If ObjectToRead.ResourceFormat Is Nothing Then
				Return True
			End If

			Select Case ObjectToRead.ObjectType
				Case ObjectType.AnalogInput
					Return TypeOf ObjectToRead.ResourceFormat Is EngineeringUnitsFormat
				Case ObjectType.BinaryInput
					Return TypeOf ObjectToRead.ResourceFormat Is BooleanFormat OrElse TypeOf ObjectToRead.ResourceFormat Is EnumFormat
				Case Else
					Return False
			End Select
		End Function

#End Region

	End Class
End Namespace
