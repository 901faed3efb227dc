' Rewrites the unit facets of a Tridium XML node when the target measurement system calls for a
' different unit. Convert finds the facets element named by the rule and looks up the source unit
' and its counterpart unit. Depending on the rule's type, it then either rewrites the facet text
' (format name, short name, scale, min and max) or converts the numeric attributes chosen by the
' rule's XPath. Facet text is handled as fields split on ';', '|' and ':' and rejoined with the
' separators in the pattern's order. All parsing state sits in shared fields, so SetBaseValue must
' run before the field setters and GetBaseValue, and each format conversion overwrites the
' previous one's state.
Imports Braretix.Gpl.Conversion.Ax.Rules

Namespace Tools
Public NotInheritable Class AxXmlNodes

    ''' <summary>
    ''' Initialize on this pattern gives 12 fields with keys Format→1, ShortName→2, Scale→4, Min→9,
    ''' Max→11. Empty pieces get no key, and the 11 separators ":;;;;|:|:|:" are recorded in their
    ''' order.
    ''' </summary>
    Private Const ProxyPointFacetsDefinition = ":Format;ShortName;;Scale;|:|:Min|:Max"

    Private Shared ReadOnly ProxyPointFacetsSeparators() As Char = {";"c, "|"c, ":"c}

    ''' <summary>
    ''' Entry i is the separator that Join writes before field i; entry 0 is empty, so no separator
    ''' is written before the first field.
    ''' </summary>
    Private Shared OrderedSeparators() As String

    Private Shared BaseValue() As String

    ''' <summary>
    ''' Holds any text that comes before "units=u"; it is never split, and GetBaseValue puts it back
    ''' unchanged in front of the rejoined fields.
    ''' </summary>
    Private Shared Prefix As String

    Private Shared Keys As New Dictionary(Of String, Integer)

    Private Shared m_Separators() As Char = Nothing

    Friend Shared Property Separators() As Char()
        Get
            ' The first read builds the default layout. Because Initialize ends by assigning
            ' Separators, that first read also fills Keys and OrderedSeparators, which the field
            ' setters and Join depend on.
            If (m_Separators Is Nothing) Then
                AxXmlNodes.Initialize(AxXmlNodes.ProxyPointFacetsDefinition, AxXmlNodes.ProxyPointFacetsSeparators)
            End If

            Return m_Separators
        End Get
        Set(value As Char())
            m_Separators = value

        End Set
    End Property

    Public Shared Sub Initialize(ByVal formatTextWithFieldKeys As String, ByVal separators() As Char)
        Dim fieldKeys() As String = formatTextWithFieldKeys.Split(separators)
        ' Clearing lets a second Initialize replace the layout; a field name that appears twice in
        ' the pattern would make Add throw.
        Keys.Clear()
        For index As Integer = 0 To fieldKeys.Length - 1
            If String.IsNullOrEmpty(fieldKeys(index)) Then
                Continue For

            End If
            Keys.Add(fieldKeys(index), index)

        Next
        Dim stringSeparators As String = New String(separators)
        Dim patternSeparators As String = String.Empty

        ' Split yields one more piece than there are separators, so the separator characters
        ' collected here fill entries 1 to n-1 of the ordered list.
        For i As Integer = 0 To formatTextWithFieldKeys.Length - 1
            If Not stringSeparators.Contains(formatTextWithFieldKeys.Substring(i, 1)) Then
                Continue For

            End If
            patternSeparators &= formatTextWithFieldKeys.Substring(i, 1)

        Next

        Dim orderSeparators() As String = New String((fieldKeys.Length - 1)) {}
        For i As Integer = 1 To orderSeparators.Length - 1
            orderSeparators(i) = patternSeparators.Substring(i - 1, 1)

        Next

        orderSeparators(0) = String.Empty
        AxXmlNodes.OrderedSeparators = orderSeparators
        AxXmlNodes.Separators = separators

    End Sub

    Private Shared Function GetFieldValue(ByVal key As String) As String
        If AxXmlNodes.BaseValue Is Nothing OrElse AxXmlNodes.BaseValue.Length = 0 OrElse Not AxXmlNodes.Keys.ContainsKey(key) Then
            Return String.Empty

        End If

        Dim index As Integer = AxXmlNodes.Keys(key)
        If AxXmlNodes.BaseValue.GetUpperBound(0) < index Then
            Return String.Empty

        End If

        Return AxXmlNodes.BaseValue(index)

    End Function

    ''' <summary>
    ''' Writes into the shared BaseValue array in place. ConvertFormat ignores the returned string
    ''' and later reads the result through GetBaseValue. An unknown key or an empty BaseValue leaves
    ''' the array untouched.
    ''' </summary>
    Private Shared Function SetFieldValue(ByVal value As String, ByVal key As String) As String

        If AxXmlNodes.BaseValue Is Nothing OrElse AxXmlNodes.BaseValue.Length = 0 OrElse Not AxXmlNodes.Keys.ContainsKey(key) Then
            Return String.Empty

        End If

        Dim index As Integer = AxXmlNodes.Keys(key)
        If AxXmlNodes.BaseValue.GetUpperBound(0) < index Then
            Return AxXmlNodes.Join(AxXmlNodes.BaseValue)

        End If

        AxXmlNodes.BaseValue(index) = value
        Return AxXmlNodes.Join(AxXmlNodes.BaseValue)

    End Function

    Private Shared Function GetFieldValue(ByVal baseValue As String, ByVal key As String) As String
        If String.IsNullOrEmpty(baseValue) OrElse Not AxXmlNodes.Keys.ContainsKey(key) Then
            Return String.Empty

        End If

        Dim index As Integer = AxXmlNodes.Keys(key)
        Dim items() As String = baseValue.Split(AxXmlNodes.Separators)
        If items.GetUpperBound(0) < index Then
            Return String.Empty

        End If

        Return items(index)

    End Function

    Private Shared Function SetFieldValue(ByVal baseValue As String, ByVal value As String, ByVal key As String) As String
        If String.IsNullOrEmpty(baseValue) OrElse Not AxXmlNodes.Keys.ContainsKey(key) Then
            Return String.Empty

        End If

        Dim items() As String = baseValue.Split(AxXmlNodes.Separators)
        Dim index As Integer = AxXmlNodes.Keys(key)

        If items.GetUpperBound(0) < index Then
            Return baseValue

        End If

        items(index) = value
        Return AxXmlNodes.Join(items)

    End Function

    ''' <summary>
    ''' Walks the items by index into OrderedSeparators, so it needs at most as many items as the
    ''' pattern has fields. Fewer items are rejoined using only the leading separators.
    ''' </summary>
    Private Shared Function Join(ByVal items() As String) As String
        Dim item As String = String.Empty

        For index As Integer = 0 To items.Length - 1
            item = item & AxXmlNodes.OrderedSeparators(index) & items(index)

        Next

        Return item

    End Function

    Private Shared Sub SetBaseValue(ByVal value As String)
        Dim index As Integer = value.IndexOf("units=u")
        ' A match at position 0 would give an empty prefix anyway, so it is handled like the
        ' not-found case and the whole value is split.
        If index <= 0 Then
            Prefix = String.Empty
            BaseValue = value.Split(AxXmlNodes.Separators)

            Return

        End If

        Prefix = value.Substring(0, index)
        BaseValue = value.Substring(index).Split(AxXmlNodes.Separators)

    End Sub

    Private Shared Function GetBaseValue() As String
        Return Prefix & AxXmlNodes.Join(AxXmlNodes.BaseValue)

    End Function

    ''' <summary>
    ''' Returns False, changing nothing, when there is no source unit, when it has no counterpart in
    ''' the target system, or when Units says the system needs no change. GetDualUnit tolerates a
    ''' Nothing source unit, so it can run before the check.
    ''' </summary>
    Public Shared Function Convert(ByVal context As Ax.AxConversionContext, ByVal item As Xml.XmlNode, ByVal owner As Ax.Rules.AxXmlNodeRule) As Boolean
        Dim facets As Xml.XmlNode = item.SelectSingleNode(String.Format("descendant::p[@n='{0}']", owner.FacetsName))
        Dim fromUnit As Ax.AxTridiumUnit = context.GetTridiumUnit(Units.GetTridiumXmlUnitName(facets))
        Dim toUnit As Ax.AxTridiumUnit = AxXmlNodes.GetDualUnit(context, fromUnit)

        If fromUnit Is Nothing OrElse toUnit Is Nothing OrElse Not Units.MeasurementSystemNeedChange(context.MeasurementSystem, fromUnit) Then
            Return False

        End If

        AxXmlNodes.Convert(context, facets, fromUnit, toUnit, owner)

        Return True

    End Function

    Private Shared Sub Convert(ByVal context As Ax.AxConversionContext, ByVal facets As Xml.XmlNode, ByVal fromUnit As Ax.AxTridiumUnit, ByVal toUnit As Ax.AxTridiumUnit, ByVal owner As Ax.Rules.AxXmlNodeRule)
        ' The first rule type that matches wins. An owner that is neither a format rule nor a
        ' value rule matches no case, and the facets are left as they are.
        Select Case True
            Case TypeOf owner Is AxXmlFormatNodeRule
                AxXmlNodes.ConvertFormat(context, facets, fromUnit, toUnit, owner)

            Case TypeOf owner Is AxXmlValueNodeRule
                AxXmlNodes.ConvertNodeNumericValues(facets, fromUnit, toUnit, owner)

        End Select

    End Sub

    Private Shared Sub ConvertFormat(ByVal context As Ax.AxConversionContext, ByVal facets As Xml.XmlNode, ByVal fromUnit As Ax.AxTridiumUnit, ByVal toUnit As Ax.AxTridiumUnit, ByVal owner As Ax.Rules.AxXmlNodeRule)

        ' The order matters: parsing must come first so that Format, ShortName and Scale land in
        ' the shared fields. Min and max are converted only after the rejoin, because they are
        ' found by searching the rebuilt text.
        AxXmlNodes.SetBaseValue(facets.Attributes("v").Value)
        AxXmlNodes.SetFieldValue(toUnit.TridiumUnitName, "Format")
        AxXmlNodes.SetFieldValue(toUnit.TridiumUnitShort, "ShortName")

        AxXmlNodes.SetFieldValue(AxXmlNodes.GetScaleDescription(toUnit), "Scale")

        Dim baseValue As String = AxXmlNodes.GetBaseValue()

        baseValue = AxXmlNodes.ConvertMinMaxValue("min", baseValue, fromUnit, toUnit)
        baseValue = AxXmlNodes.ConvertMinMaxValue("max", baseValue, fromUnit, toUnit)
        facets.Attributes("v").Value = baseValue

    End Sub

    Private Shared Function GetDoublevalueExpression(ByVal value As String) As String
        If Not Units.IsConvertibleValue(value) Then
            Return value

        End If

        ' The pattern keeps at least one decimal digit and trims trailing zeros, so "100" becomes
        ' "100.0" and "12.50" becomes "12.5". Text that is not convertible is returned as is.
        Return CDbl(value).ToString("#0.0######################")

    End Function

    ''' <summary>
    ''' A missing or empty value is left alone. A converted value that Units does not judge
    ''' convertible is also dropped by SetValue, which keeps the old text.
    ''' </summary>
    Private Shared Function ConvertMinMaxValue(ByVal name As String, ByVal baseValue As String, ByVal fromUnit As Ax.AxTridiumUnit, ByVal toUnit As Ax.AxTridiumUnit) As String
        Dim value As String = AxXmlNodes.GetValue(name, baseValue)

        If Not String.IsNullOrEmpty(value) Then
            value = Units.Convert(value, fromUnit, toUnit)
            baseValue = AxXmlNodes.SetValue(name, value, baseValue)

        End If

        Return baseValue

    End Function

    ''' <summary>
    ''' Maps the unit to its counterpart in the context's measurement system, then resolves that
    ''' counterpart to a Tridium unit by Id. Either step failing yields Nothing.
    ''' </summary>
    Private Shared Function GetDualUnit(ByVal context As Ax.AxConversionContext, ByVal unit As Ax.AxTridiumUnit) As Ax.AxTridiumUnit
        If unit Is Nothing Then
            Return Nothing

        End If

        Dim dualUnit As Braretix.Network.Data.Units.Unit = Units.ConvertFormat(unit, context.MeasurementSystem)
        If dualUnit Is Nothing OrElse Not context.TridiumUnitsById.ContainsKey(dualUnit.Id) Then
            Return Nothing

        End If

        Return context.TridiumUnitsById(dualUnit.Id)

    End Function

    ''' <summary>
    ''' Scale 1.8 with offset 32 gives "*1.8+32", and scale 1 with offset -40 gives "-40". A scale
    ''' of 0 or 1 is omitted, and a negative offset carries its own sign, so no "+" is added.
    ''' </summary>
    Private Shared Function GetScaleDescription(ByVal unit As Ax.AxTridiumUnit) As String
        Dim scale As String = String.Empty

        Dim factor As Double = unit.Scale

        If factor <> 1 AndAlso factor <> 0 Then
            scale = scale & "*" & unit.Scale

        End If

        factor = unit.Offset

        If factor = 0 Then
            Return scale
        End If

        If factor > 0 Then
            scale = scale & "+" & unit.Offset

        Else
            scale = scale & unit.Offset

        End If

        Return scale

    End Function

    ''' <summary>
    ''' ValueXPath must select attributes, since each node is cast to XmlAttribute. Values the rule
    ''' reserves for the source unit are kept; every other value is converted and formatted with at
    ''' least one decimal digit.
    ''' </summary>
    Private Shared Sub ConvertNodeNumericValues(ByVal facets As Xml.XmlNode, ByVal fromUnit As Ax.AxTridiumUnit, ByVal toUnit As Ax.AxTridiumUnit, ByVal owner As Ax.Rules.AxXmlValueNodeRule)
        Dim values As Xml.XmlNodeList = facets.SelectNodes(owner.ValueXPath)

        For Each value As Xml.XmlAttribute In values
            If owner.IsReservedValue(value.Value, fromUnit) Then
                Continue For

            End If

            value.Value = GetDoublevalueExpression(Units.Convert(value.Value, fromUnit, toUnit))

        Next

    End Sub

    ''' <summary>
    ''' The value starts three characters after the name, skipping "=d:", and runs to the next '|'
    ''' or to the end of the string. For example, "x|min=d:32|max=d:212" gives "32" for min and
    ''' "212" for max.
    ''' </summary>
    Private Shared Function GetValue(ByVal name As String, ByVal baseValue As String) As String
        Dim index As Integer = baseValue.IndexOf(name)
        If index < 0 Then
            Return String.Empty

        End If

        Dim indexSeparator As Integer = baseValue.IndexOf("|", index)

        Dim indexStart = index + name.Length + "=d:".Length

        If indexSeparator < 0 Then
            Return baseValue.Substring(indexStart)

        End If

        Return baseValue.Substring(indexStart, indexSeparator - indexStart)

    End Function

    ''' <summary>
    ''' Replaces the same span that GetValue reads and keeps the text on both sides. A missing name
    ''' or a value that is not convertible returns baseValue unchanged.
    ''' </summary>
    Private Shared Function SetValue(ByVal name As String, ByVal value As String, ByVal baseValue As String) As String
        Dim index As Integer = baseValue.IndexOf(name)

        If index < 0 OrElse Not Units.IsConvertibleValue(value) Then
            Return baseValue

        End If

        value = GetDoublevalueExpression(value)
        Dim indexSeparator As Integer = baseValue.IndexOf("|", index)
        Dim indexStart = index + name.Length + "=d:".Length

        If indexSeparator < 0 Then
            Return baseValue.Substring(0, indexStart) & value

        End If

        Return baseValue.Substring(0, indexStart) & value & baseValue.Substring(indexSeparator)

    End Function

End Class

End Namespace
