Imports System.Globalization
Imports System.Xml
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Xml
Imports Braretix.Network.Data

Namespace Model.Configuration.IP.EnOcean

    ''' <summary>
    ''' Class serializing an instance of <see cref="EnOceanPoint"/> in Xml format.
    ''' </summary>
    Public Class EnOceanPointXmlWriter
        Inherits ComponentXmlWriter


        ''' <summary>
        ''' Gets or sets the <see cref="EnOceanPoint"/> to write.
        ''' </summary>
        Public Overloads Property ObjectToWrite As EnOceanPoint
            Get
                Return DirectCast(MyBase.ObjectToWrite, EnOceanPoint)
            End Get
            Set(value As EnOceanPoint)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <see cref="ObjectXmlWriter.CanWrite(Type)" />
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(EnOceanPoint).IsAssignableFrom(objectType)
        End Function

        ''' <see cref="ComponentXmlWriter.WritePropertyToXmlNode"/>
        Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
            ' filter non-operational properties
            Dim operationalAttribute As OperationalAttribute = prop.GetAttribute(Of OperationalAttribute)()
            ' Non-operational properties are skipped before the units and reference handling.
            If operationalAttribute IsNot Nothing AndAlso Not operationalAttribute.Operational Then
                ' don't write the property
                Return
            End If

            ' With base units present, the value is converted to the point's selected Units and
            ' written in invariant culture, so the decimal separator is always "." (e.g. 21.5).
            If HasUnits() AndAlso TypeOf prop Is IPropertyWithUnits Then
                Dim propertyWithUnits As IPropertyWithUnits = DirectCast(prop, IPropertyWithUnits)

                Dim floatValue As Single = CSng(propertyWithUnits.GetValueForUnit(propertyWithUnits.Units))
                Dim value As String = floatValue.ToString(CultureInfo.InvariantCulture)

                XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(XmlAttributeResolver.GetXmlPropertyName(prop)), node, value)
            ElseIf prop Is ObjectToWrite.ResourceReference Then
                ' The resource reference is written through its own writer instead of as a plain
                ' property value.
                [Shared].Properties.ObjectXmlHelper.WriteToXmlNode(ObjectToWrite.ResourceReference.Value, node, False, WriterResolver)
            Else
                MyBase.WritePropertyToXmlNode(prop, node)
            End If
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)

            Dim deviceResource As EnOceanDeviceResource = ObjectToWrite.GetDeviceResource()
            If deviceResource IsNot Nothing Then
                Dim deviceType As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(deviceResource.DeviceType.Value)
                If deviceType IsNot Nothing Then
                    ' If input has additional properties, add via device profile
                    Dim input As EnOceanDeviceInputInfo = deviceType.DeviceInputs.Where(Function(i) ObjectToWrite.Name.Value.StartsWith(i.Name)).FirstOrDefault()

                    If input IsNot Nothing Then
                        WriteInputAdditionalAttributes(input, node)

                        WriteInputConversionLookupTable(input, node)
                    End If
                End If

                ' Scaling factors depend only on the point's units, so they are written even when
                ' the device type is not in the profile manager.
                WriteInputScalingFactors(node)
            End If
        End Sub

        ''' <summary>
        ''' Write the additional attributes on the xml node
        ''' </summary>
        ''' <param name="deviceInputInfo">The properties of device profile</param>
        ''' <param name="node">The XML node where all attributes are added</param>
        Private Sub WriteInputAdditionalAttributes(deviceInputInfo As EnOceanDeviceInputInfo, node As XmlNode)
            Dim attributeNames As String() = {"bitSize",
                                              "bitOffset",
                                              "conversionType"}

            For Each attributeName In attributeNames
                ' Matched by case-insensitive suffix of the bound property; the first match is
                ' used, and attributes with no match are left out.
                Dim propertyInfo = deviceInputInfo.DeviceProperties.Where(Function(p) p.BoundProperty.EndsWith(attributeName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault()

                If propertyInfo IsNot Nothing Then
                    Dim propValue = ObjectToWrite.Properties(propertyInfo.Name)

                    ' When the point has no property under the profile name, the profile default
                    ' is written, or 0 if that default is Nothing.
                    If propValue IsNot Nothing Then
                        ' if value set via property
                        XmlTools.SetAttributeValue(attributeName, node, propValue.Value)
                    Else
                        ' No property value set, check property info default value
                        XmlTools.SetAttributeValue(attributeName, node, If(propertyInfo.DefaultValue, 0))
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Write the conversion look up table values
        ''' </summary>
        ''' <param name="deviceInputInfo">The device profile properties.</param>
        ''' <param name="node">The XML node where all properties are written.</param>
        Private Sub WriteInputConversionLookupTable(deviceInputInfo As EnOceanDeviceInputInfo, node As XmlNode)
            If IsConversionLookupTableRequired(deviceInputInfo) Then
                Dim entries As New List(Of EnOceanPointLookupTableEntry)()
                ' Bound properties look like "LookupTable/Value/Entries(2)/XValue"; the index
                ' picks the entry and the axis letter its X or Y value.
                Dim pattern As String = ".*LookupTable/Value/Entries\((?<index>\d+)\)/(?<axis>[X|Y])Value"

                ' Every property passing this looser filter must also match the full pattern,
                ' since its index is parsed unconditionally.
                For Each conversionLookupTable As EnOceanDeviceInputPropertyInfo In deviceInputInfo.DeviceProperties.Where(Function(prop) System.Text.RegularExpressions.Regex.IsMatch(prop.BoundProperty, ".*LookupTable.*Value")).ToList()
                    Dim matchedLookup As Match = Regex.Match(conversionLookupTable.BoundProperty, pattern)
                    Dim entryIndex As Integer = Integer.Parse(matchedLookup.Groups("index").Value)
                    Dim tableEntry As EnOceanPointLookupTableEntry = entries.ElementAtOrDefault(entryIndex)

                    If tableEntry Is Nothing Then
                        tableEntry = New EnOceanPointLookupTableEntry()
                        ' Insert needs entryIndex no greater than entries.Count, so profile
                        ' entries must come in ascending index order without gaps; X and Y of one
                        ' index share an entry.
                        entries.Insert(entryIndex, tableEntry)
                    End If

                    Select Case matchedLookup.Groups("axis").Value
                        Case "X"
                            tableEntry.X.Value = conversionLookupTable.DefaultValue
                        Case "Y"
                            tableEntry.Y.Value = conversionLookupTable.DefaultValue
                    End Select
                Next

                If entries.Count > 0 Then
                    Dim lookupNode As XmlNode = XmlTools.AppendElement(node, "LookupTable")

                    For Each entry As EnOceanPointLookupTableEntry In entries
                        ObjectXmlHelper.WriteToXmlNode(entry, lookupNode, WriterResolver)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Determines whether the binary conversion lookup table is required.
        ''' </summary>
        ''' <param name="deviceInputInfo">The device profile properties.</param>
        ''' <returns>Return true if the conversion type is lookup table else return false</returns>
        Private Function IsConversionLookupTableRequired(deviceInputInfo As EnOceanDeviceInputInfo) As Boolean
            Dim conversionTypeProperty = deviceInputInfo.DeviceProperties.Where(Function(prop) prop.BoundProperty.EndsWith("ConversionType", StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault()

            ' Enum.Parse is case-sensitive and throws on an unknown name, so each input here,
            ' Button included, needs a ConversionType property whose default names an enum member.
            If ([Enum].Parse(GetType(EnOceanDeviceInputConversionType), conversionTypeProperty.DefaultValue) = EnOceanDeviceInputConversionType.BinaryStateLookupTable) = True Then
                Return True
            ElseIf String.Equals(deviceInputInfo.Name, "Button", StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Write the input scaling factor to the xml node
        ''' </summary>
        ''' <param name="node">The xml node where all properties are written</param>
        Private Sub WriteInputScalingFactors(node As XmlNode)
            If IsScalingFactorsRequired() Then
                ' BaseUnits scale 1, offset 0 and Units scale 2, offset 10 give valueScale 0.5 and
                ' valueOffset -5.
                Dim valueScale As Single = CSng(ObjectToWrite.Default.BaseUnits.Scale / ObjectToWrite.Default.Units.Scale)
                Dim convertedValueScale As String = valueScale.ToString(CultureInfo.InvariantCulture)
                XmlTools.SetAttributeValue("valueScale", node, convertedValueScale)

                Dim valueOffset As Single = CSng((ObjectToWrite.Default.BaseUnits.Offset - ObjectToWrite.Default.Units.Offset) / ObjectToWrite.Default.Units.Scale)
                Dim convertedValueOffset As String = valueOffset.ToString(CultureInfo.InvariantCulture)
                XmlTools.SetAttributeValue("valueOffset", node, convertedValueOffset)
            End If
        End Sub

        ''' <summary>
        ''' Determines whether the point scaling factors are required.
        ''' </summary>
        ''' <returns>True if the scaling factors are required else return false</returns>
        Private Function IsScalingFactorsRequired() As Boolean
            Dim minValueOperationAttr As OperationalAttribute = ObjectToWrite.MinValue.GetAttribute(Of OperationalAttribute)()
            ' An operational MinValue suppresses scaling factors even when units exist.
            If minValueOperationAttr IsNot Nothing AndAlso minValueOperationAttr.Operational Then
                Return False
            ElseIf Not HasUnits() Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Determines whether point profile has unit and base unit.
        ''' </summary>
        ''' <returns>True when profile has unit and base unit.</returns>
        Private Function HasUnits() As Boolean
            ' Units must be set whenever BaseUnits is, because the scaling divides by Units.Scale.
            Return ObjectToWrite.Default.BaseUnits IsNot Nothing
        End Function
    End Class
End Namespace
