' Serializes a BACnet IP sunblind output object by writing, into its own xml node, settings held
' by the sunblind output resource that owns it. After the base virtual properties, the writer
' takes the first relation in which the object is the target of a sunblind output resource. If the
' object is a translation output or a rotation output, it copies the matching group of properties
' from that parent. Each value passes through GetPropertyValue, which converts properties with
' units from the base unit to the configuration unit named in the parent's sunblind output info,
' and formats every value with the invariant culture. Objects without such a parent, or of another
' output type, get only the base properties.
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Properties
Imports System.Globalization
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Info

Namespace Configuration.IP


    Public Class BacnetIPSunblindOutputObjectResourceXmlWriter
        Inherits BacnetIPObjectResourceXmlWriter

#Region "Public methods"

        ''' <summary>
        ''' Typed view over the base object; DirectCast throws if the base holds an unrelated type.
        ''' </summary>
        Public Property ObjectToWrite() As BacnetIPSunblindOutputObjectResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPSunblindOutputObjectResource)
            End Get
            Set(ByVal value As BacnetIPSunblindOutputObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#Region "Base class"

        ''' <summary>
        ''' True for the sunblind output object type and its subclasses.
        ''' </summary>
        Public Overrides Function CanWrite(ObjectType As Type) As Boolean

            Return GetType(BacnetIPSunblindOutputObjectResource).IsAssignableFrom(ObjectType)

        End Function

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
            ' The base virtual properties are written before the parent's settings are added to
            ' the same node.
            MyBase.WriteVirtualPropertiesToXmlNode(node)

            ' Only the first relation is used when several sunblind output resources link to this
            ' object; FirstOrDefault yields Nothing when there are none.
            Dim parentLink = ObjectToWrite.GetRelationsAsTarget(GetType(BacnetIPSunblindOutputResource)).FirstOrDefault()

            If parentLink IsNot Nothing Then
                ' An output type other than Translation or Rotation matches no case and writes
                ' nothing extra.
                Select Case ObjectToWrite.OutputObjectType.Value
                    Case BacnetIPSunblindOutputObjectType.Translation
                        ' The parent is the FromResource of the relation, cast to the sunblind
                        ' output resource type.
                        WriteSunblindTranslationProperties(DirectCast(parentLink.FromResource, BacnetIPSunblindOutputResource), node)

                    Case BacnetIPSunblindOutputObjectType.Rotation
                        WriteSunblindRotationProperties(DirectCast(parentLink.FromResource, BacnetIPSunblindOutputResource), node)
                End Select
            End If
        End Sub

#End Region

#End Region

#Region "Private methods"

        ''' <summary>
        ''' Writes ten rotation settings of the parent, each under Configuration with the element
        ''' name that the attribute resolver gives for that property, so the xml names follow the
        ''' resolver rather than the property names in code.
        ''' </summary>
        Private Sub WriteSunblindRotationProperties(ByVal resource As BacnetIPSunblindOutputResource, ByVal node As XmlNode)

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.RotationDefaultAction), GetPropertyValue(resource.SunblindOutputInfo, resource.RotationDefaultAction))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.RotationMinPosition), GetPropertyValue(resource.SunblindOutputInfo, resource.RotationMinPosition))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.RotationMaxPosition), GetPropertyValue(resource.SunblindOutputInfo, resource.RotationMaxPosition))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.RotationRealMinPosition), GetPropertyValue(resource.SunblindOutputInfo, resource.RotationRealMinPosition))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.RotationRealMaxPosition), GetPropertyValue(resource.SunblindOutputInfo, resource.RotationRealMaxPosition))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.RotationReverseAction), GetPropertyValue(resource.SunblindOutputInfo, resource.RotationReverseAction))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.RotationSteps), GetPropertyValue(resource.SunblindOutputInfo, resource.RotationSteps))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.RotationStepDelay), GetPropertyValue(resource.SunblindOutputInfo, resource.RotationStepDelay))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.RotationTime), GetPropertyValue(resource.SunblindOutputInfo, resource.RotationTime))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.RotationRatio), GetPropertyValue(resource.SunblindOutputInfo, resource.RotationRatio))

        End Sub

        ''' <summary>
        ''' Same pattern as the rotation group, with five translation settings.
        ''' </summary>
        Private Sub WriteSunblindTranslationProperties(ByVal resource As BacnetIPSunblindOutputResource, ByVal node As XmlNode)
            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.TranslationDefaultAction), GetPropertyValue(resource.SunblindOutputInfo, resource.TranslationDefaultAction))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.TranslationMinPosition), GetPropertyValue(resource.SunblindOutputInfo, resource.TranslationMinPosition))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.TranslationMaxPosition), GetPropertyValue(resource.SunblindOutputInfo, resource.TranslationMaxPosition))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.TranslationReverseAction), GetPropertyValue(resource.SunblindOutputInfo, resource.TranslationReverseAction))

            XmlTools.WriteElementValueFromPath(node, "Configuration\" & MyBase.XmlAttributeResolver.GetXmlPropertyName(resource.TranslationTime), GetPropertyValue(resource.SunblindOutputInfo, resource.TranslationTime))
        End Sub


        ''' <summary>
        ''' Turns a property into the text written to xml. A property is converted only if it
        ''' implements IPropertyWithUnits, the info has exactly one entry bound to its name
        ''' (compared ignoring case), and both unit ids are set. Otherwise the base value or the
        ''' plain value is written unconverted.
        ''' </summary>
        Private Function GetPropertyValue(ByVal info As Common.SunblindOutputInfo, ByVal prop As ObjectProperty) As String

            If TypeOf prop Is IPropertyWithUnits Then
                If info IsNot Nothing Then
                    ' SingleOrDefault throws if two entries are bound to the same name, and yields
                    ' Nothing when none matches.
                    Dim propInfo = info.SunblindOutputProperties.SingleOrDefault(Function(p As Common.LightAndSunblindPropertyInfo) p.BoundProperty.Equals(prop.Name, StringComparison.InvariantCultureIgnoreCase))
                    ' EngineeringUnits.None on either side means no unit to convert between, so
                    ' the base value is written as it is.
                    If propInfo IsNot Nothing AndAlso propInfo.BaseUnitId <> EngineeringUnits.None AndAlso propInfo.ConfigUnitId <> EngineeringUnits.None Then
                        ' The converted number is formatted with the invariant culture, so 1.5 is
                        ' written as 1.5 whatever the machine's regional settings, and it parses
                        ' back the same way.
                        Return Convert.ToString(UnitsManager.ConvertValue(DirectCast(prop, IPropertyWithUnits).BaseValue, CType(propInfo.BaseUnitId, EngineeringUnits), CType(propInfo.ConfigUnitId, EngineeringUnits)), CultureInfo.InvariantCulture)
                    End If
                End If
                ' Reached when info is Nothing, when no entry matches, or when either unit is
                ' None.
                Return Convert.ToString(DirectCast(prop, IPropertyWithUnits).BaseValue, CultureInfo.InvariantCulture)
            End If
            ' Properties without units write their Value, also formatted with the invariant
            ' culture.
            Return Convert.ToString(prop.Value, CultureInfo.InvariantCulture)

        End Function

#End Region
    End Class
End Namespace
