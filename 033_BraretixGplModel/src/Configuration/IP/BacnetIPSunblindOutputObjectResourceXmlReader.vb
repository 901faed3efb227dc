' Reads a BACnet IP sunblind output object from XML and stores translation or rotation settings on
' the sunblind output it belongs to. After the base reader runs, the output is found through the
' first relationship where this object is the target and the source is a
' BacnetIPSunblindOutputResource; if there is none, nothing more is read. The object's
' OutputObjectType picks which group of the output's properties is read. Each property goes
' through one helper, which parses the node text and converts units using the output's
' SunblindOutputInfo.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Shared.ObjectMerges
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Extensions
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Globalization
Imports System.Xml

Namespace Configuration.IP

#Region " XmlReader "

	Public Class BacnetIPSunblindOutputObjectResourceXmlReader
		Inherits BacnetIPObjectResourceXmlReader

		Public Sub New()
		End Sub

		Public Overloads Property ObjectToRead As BacnetIPSunblindOutputObjectResource
			Get
				Return DirectCast(MyBase.ObjectToRead, BacnetIPSunblindOutputObjectResource)
			End Get
			Set(value As BacnetIPSunblindOutputObjectResource)
				MyBase.ObjectToRead = value
			End Set
		End Property

		Public Overrides Function CanRead(objectType As Type) As Boolean
			Return GetType(BacnetIPSunblindOutputObjectResource).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub ReadVirtualPropertiesFromXmlNode(node As XmlNode)
			MyBase.ReadVirtualPropertiesFromXmlNode(node)

			' Only the first matching relationship is used, so an object linked to several outputs
			' updates just one of them.
			Dim relationWithOutput As ResourceRelationship = Me.ObjectToRead.GetRelationsAsTarget(GetType(BacnetIPSunblindOutputResource)).FirstOrDefault()
			If relationWithOutput IsNot Nothing Then
				' Types other than Translation and Rotation read nothing further.
				Select Case Me.ObjectToRead.OutputObjectType.Value
					Case BacnetIPSunblindOutputObjectType.Translation
						' FromResource is cast to the output type; the properties being set belong
						' to that output, not to this object.
						Me.ReadSunblindTranslationProperties(DirectCast(relationWithOutput.FromResource, BacnetIPSunblindOutputResource), node)
					Case BacnetIPSunblindOutputObjectType.Rotation
						Me.ReadSunblindRotationProperties(DirectCast(relationWithOutput.FromResource, BacnetIPSunblindOutputResource), node)
				End Select
			End If
		End Sub

		Private Sub ReadSunblindTranslationProperties(resource As BacnetIPSunblindOutputResource, node As XmlNode)
			' Each property is parsed as the type given here: the reverse action as Boolean, the
			' rest as Single.
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.TranslationDefaultAction, GetType(Single))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.TranslationMinPosition, GetType(Single))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.TranslationMaxPosition, GetType(Single))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.TranslationReverseAction, GetType(Boolean))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.TranslationTime, GetType(Single))
		End Sub

		Private Sub ReadSunblindRotationProperties(resource As BacnetIPSunblindOutputResource, node As XmlNode)
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.RotationDefaultAction, GetType(Single))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.RotationMinPosition, GetType(Single))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.RotationMaxPosition, GetType(Single))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.RotationRealMinPosition, GetType(Single))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.RotationRealMaxPosition, GetType(Single))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.RotationReverseAction, GetType(Boolean))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.RotationSteps, GetType(Single))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.RotationStepDelay, GetType(Single))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.RotationRatio, GetType(Single))
			Me.SetPropertyValueFromXmlNode(resource.SunblindOutputInfo, node, resource.RotationTime, GetType(Single))
		End Sub

		Private Sub SetPropertyValueFromXmlNode(info As SunblindOutputInfo, node As XmlNode, prop As ObjectProperty, valueType As Type)
			' A property with no node is skipped and keeps its current value.
			Dim propNode As XmlNode = prop.CreateReader(Of ObjectPropertyXmlReader)(MyBase.ReaderResolver).GetNodeForReading(node)
			If propNode Is Nothing Then
				Return
			End If

			' Parsing uses the invariant culture, so "0.5" parses and "0,5" does not; text that
			' cannot be converted throws.
			Dim value As Object = Convert.ChangeType(propNode.InnerText, valueType, CultureInfo.InvariantCulture)

			If TypeOf prop Is IPropertyWithUnits AndAlso info IsNot Nothing Then
				' Matched by name, ignoring case; SingleOrDefault throws if several entries share
				' the name.
				Dim infoProp As LightAndSunblindPropertyInfo = info.SunblindOutputProperties.SingleOrDefault(Function(p) p.BoundProperty.Equals(prop.Name, StringComparison.InvariantCultureIgnoreCase))

				' When either unit id is 95 or no entry matches, control falls through to
				' FastSetValue with the unconverted value.
				If infoProp IsNot Nothing AndAlso infoProp.BaseUnitId <> 95 AndAlso infoProp.ConfigUnitId <> 95 Then
					' The parsed value is taken to be in the configured unit and stored as the
					' base value. The method then returns, so FastSetValue is not applied as well.
					DirectCast(prop, IPropertyWithUnits).BaseValue = Braretix.Network.Data.Units.UnitsManager.ConvertValue(CDbl(value), CType(infoProp.ConfigUnitId, Braretix.Network.Data.Units.EngineeringUnits), CType(infoProp.BaseUnitId, Braretix.Network.Data.Units.EngineeringUnits))
					Return
				End If
			End If

			' Reached for properties without units, when there is no SunblindOutputInfo, or when
			' conversion was skipped.
			prop.FastSetValue(value)
		End Sub
	End Class

#End Region

End Namespace
