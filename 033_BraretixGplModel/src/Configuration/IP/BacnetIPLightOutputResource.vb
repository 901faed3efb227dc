' Reads and writes the XML form of a BACnet IP light output, adding light-specific handling on top
' of the base object reader and writer. Reader and writer treat a Light230V output the same way:
' DefaultAction maps to the text Active or Inactive, and ObjectUnit, CovIncrement and FadeTime are
' neither read nor written. For other outputs, a property with units that has a matching
' description in LightOutputInfo is converted between its configured unit and its base unit.
' Reading converts from config to base, writing from base to config. The writer also leaves out
' ReverseAction and adds the module number.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectMerges
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Extensions
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Configuration.IP

#Region " XmlReader "

	Public Class BacnetIPLightOutputResourceXmlReader
		Inherits BacnetIPObjectResourceXmlReader

		Public Sub New()
		End Sub

		Public Overloads Property ObjectToRead As BacnetIPLightOutputResource
			Get
				Return DirectCast(MyBase.ObjectToRead, BacnetIPLightOutputResource)
			End Get
			Set(value As BacnetIPLightOutputResource)
				MyBase.ObjectToRead = value
			End Set
		End Property

		''' <summary>
		''' Accepts the resource type and any subclass of it.
		''' </summary>
		Public Overrides Function CanRead(objectType As Type) As Boolean
			Return GetType(BacnetIPLightOutputResource).IsAssignableFrom(objectType)
		End Function

		''' <summary>
		''' Override this to add custom unit handling
		''' </summary>
		''' <param name="prop"></param>
		''' <param name="parentNode"></param>
		''' <remarks></remarks>
		Protected Overrides Sub ReadPropertyFromXmlNode(prop As ObjectProperty, parentNode As XmlNode)
			' When no XML node exists for the property, it is left unchanged and the base reader
			' is not called.
			Dim node As XmlNode = prop.CreateReader(Of ObjectPropertyXmlReader)(Me.ReaderResolver).GetNodeForReading(parentNode)
			If node Is Nothing Then
				Return
			End If

			If Me.ObjectToRead.OutputType.Value = LightAndSunblindOutputType.Light230V AndAlso prop Is Me.ObjectToRead.DefaultAction Then
				' The comparison ignores case; any text other than Active, including empty text,
				' gives 0.
				Me.ObjectToRead.DefaultAction.Value = If(String.Equals(node.InnerText, "Active", StringComparison.InvariantCultureIgnoreCase), 1.0F, 0.0F)
			ElseIf Me.ObjectToRead.OutputType.Value = LightAndSunblindOutputType.Light230V AndAlso (prop Is Me.ObjectToRead.ObjectUnit OrElse prop Is Me.ObjectToRead.CovIncrement OrElse prop Is Me.ObjectToRead.FadeTime) Then
				'Don't apply units. Do nothing
			ElseIf Me.ObjectToRead.LightOutputInfo IsNot Nothing AndAlso TypeOf prop Is IPropertyWithUnits Then
				' The description is matched to the property by name, ignoring case;
				' SingleOrDefault throws if two descriptions share that name.
				Dim infoProp As LightAndSunblindPropertyInfo = Me.ObjectToRead.LightOutputInfo.LightOutputProperties.SingleOrDefault(Function(p) p.BoundProperty.Equals(prop.Name, StringComparison.InvariantCultureIgnoreCase))

				' Conversion is skipped when either unit id is 95 or no description matches, and
				' the base reader then handles the property.
				If infoProp IsNot Nothing AndAlso infoProp.BaseUnitId <> 95 AndAlso infoProp.ConfigUnitId <> 95 Then
					' With the invariant culture the text must use '.' as decimal separator, as in
					' "2.5"; text that cannot be parsed throws.
					Dim value As Object = Convert.ChangeType(node.InnerText, GetType(Double), System.Globalization.CultureInfo.InvariantCulture)
					DirectCast(prop, IPropertyWithUnits).BaseValue = UnitsManager.ConvertValue(CDbl(value), CType(infoProp.ConfigUnitId, EngineeringUnits), CType(infoProp.BaseUnitId, EngineeringUnits))
				Else
					MyBase.ReadPropertyFromXmlNode(prop, parentNode)
				End If
			Else
				MyBase.ReadPropertyFromXmlNode(prop, parentNode)
			End If
		End Sub
	End Class

	Public Class BacnetIPLightOutputResourceXmlWriter
		Inherits BacnetIPObjectResourceXmlWriter

		Public Sub New()
		End Sub

		Public Overloads Property ObjectToWrite As BacnetIPLightOutputResource
			Get
				Return DirectCast(MyBase.ObjectToWrite, BacnetIPLightOutputResource)
			End Get
			Set(value As BacnetIPLightOutputResource)
				MyBase.ObjectToWrite = value
			End Set
		End Property

		Public Overrides Function CanWrite(objectType As Type) As Boolean
			Return GetType(BacnetIPLightOutputResource).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
			MyBase.WriteVirtualPropertiesToXmlNode(node)

			' Runs after the base virtual properties, so the module number is written alongside
			' them.
			Me.WriteModuleNumberToXmlNode(node)
		End Sub

		Private Sub WriteModuleNumberToXmlNode(node As XmlNode)
			XmlTools.CreateXmlElementFromPath(node, "Configuration\ModuleNumber").InnerText = CStr(Me.ObjectToWrite.GetModuleNumber())
		End Sub

		''' <summary>
		''' Override this to add custom unit handling
		''' </summary>
		''' <param name="prop"></param>
		''' <param name="node"></param>
		''' <remarks></remarks>
		Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
			' Reverse action OFF_ON/ON_OFF shouldn't be stored in the device
			If prop Is Me.ObjectToWrite.ReverseAction Then
				Exit Sub
			End If

			If Me.ObjectToWrite.OutputType.Value = LightAndSunblindOutputType.Light230V AndAlso prop Is Me.ObjectToWrite.DefaultAction Then
				' Any nonzero value counts as Active, which mirrors the reader's 1 or 0.
				Dim defAction As String = If(Me.ObjectToWrite.DefaultAction.Value <> 0.0F, "Active", "Inactive")
				XmlTools.WriteElementValueFromPath(node, "Configuration\RelinquishDefault", defAction)
			ElseIf Me.ObjectToWrite.OutputType.Value = LightAndSunblindOutputType.Light230V AndAlso (prop Is Me.ObjectToWrite.ObjectUnit OrElse prop Is Me.ObjectToWrite.CovIncrement OrElse prop Is Me.ObjectToWrite.FadeTime) Then
				'Don't apply units. Do nothing
			ElseIf Me.ObjectToWrite.LightOutputInfo IsNot Nothing AndAlso TypeOf prop Is IPropertyWithUnits Then
				Dim infoProp As LightAndSunblindPropertyInfo = Me.ObjectToWrite.LightOutputInfo.LightOutputProperties.SingleOrDefault(Function(p) p.BoundProperty.Equals(prop.Name, StringComparison.InvariantCultureIgnoreCase))

				If infoProp IsNot Nothing AndAlso infoProp.BaseUnitId <> 95 AndAlso infoProp.ConfigUnitId <> 95 Then
					' Converts in the opposite direction from the reader, from base unit to
					' configured unit. The value is written with the invariant culture so the
					' reader can parse it back.
					Dim value As Double = UnitsManager.ConvertValue(DirectCast(prop, IPropertyWithUnits).BaseValue, CType(infoProp.BaseUnitId, EngineeringUnits), CType(infoProp.ConfigUnitId, EngineeringUnits))
					XmlTools.WriteElementValueFromPath(node, "Configuration\" + Me.XmlAttributeResolver.GetXmlPropertyName(prop), Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture))
				Else
					MyBase.WritePropertyToXmlNode(prop, node)
				End If
			Else
				MyBase.WritePropertyToXmlNode(prop, node)
			End If
		End Sub
	End Class

#End Region

End Namespace
