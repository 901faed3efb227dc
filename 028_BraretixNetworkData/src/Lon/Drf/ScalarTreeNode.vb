' Maps one scalar field of a tree node onto its bytes in a shared raw-value buffer and back. Along
' the way it applies an integer scale, an optional format conversion between base and displayed
' values, and range checks. Writes run through AssignValueLeaf, ValidateValue, the format's
' ConvertValueToBase, GetRawValueFromValue and ApplyReverseScaleToValue, ending as big-endian
' bytes at ByteOffset. Reads run the reverse path through GetValueFromStoredRawValue,
' InternalGetValueFromRawValue and GetValue. The effective range is the intersection of the type
' limits, fixed at construction, and optional custom limits created on first use; units are
' resolved on each read and never stored.
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Units

Namespace Lon.Drf
    Partial Public Class ScalarTreeNode
        Inherits TreeNodeBase
        Implements ILimitedRange, ILimitedValue, IScalable,
        IPropertyWithUnits

        ''' <summary>
        ''' Range implied by the data type (already scaled for integer types); it is set only in a
        ''' constructor.
        ''' </summary>
        Private m_TypeLimits As Limit
        ''' <summary>
        ''' Stays Nothing until CustomLimits is read; the Absolute* properties treat Nothing as "use
        ''' the type limits alone".
        ''' </summary>
        Private m_CustomLimits As Limit
        ''' <summary>
        ''' Converts between stored integers and values; the two-Double constructor uses the
        ''' identity scale (1, 0, 0).
        ''' </summary>
        Private m_Scale As ScaleInfo

        Public ReadOnly Property TypeLimits() As Limit Implements ILimitedRange.TypeLimits
            Get
                Return m_TypeLimits
            End Get
        End Property

        Public ReadOnly Property CustomLimits() As Limit Implements ILimitedRange.CustomLimits
            Get
                ' Reading this property creates custom limits equal to the type limits, so
                ' afterwards the Absolute* properties take the custom branch; the range stays the
                ' same until a bound is changed.
                If m_CustomLimits Is Nothing Then
                    m_CustomLimits = New Limit(m_TypeLimits.Minimum, m_TypeLimits.Maximum, False, Me)
                End If
                Return m_CustomLimits
            End Get
        End Property

        Public ReadOnly Property AbsoluteMinimum() As Double Implements ILimitedRange.AbsoluteMinimum
            Get
                If (m_CustomLimits Is Nothing) Then
                    Return m_TypeLimits.Minimum
                Else
                    ' The effective minimum is the higher of the two minima and the effective
                    ' maximum the lower of the two maxima, so custom limits can only narrow the
                    ' type range: type -100..100 with custom -50..200 gives -50..100.
                    If m_CustomLimits.Minimum > m_TypeLimits.Minimum Then
                        Return m_CustomLimits.Minimum
                    Else
                        Return m_TypeLimits.Minimum
                    End If
                End If
            End Get
        End Property

        Public ReadOnly Property AbsoluteMaximum() As Double Implements ILimitedRange.AbsoluteMaximum
            Get
                If (m_CustomLimits Is Nothing) Then
                    Return m_TypeLimits.Maximum
                Else
                    If m_CustomLimits.Maximum < m_TypeLimits.Maximum Then
                        Return m_CustomLimits.Maximum
                    Else
                        Return m_TypeLimits.Maximum
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same intersection on the limits' base values; ValidateRawValue and
        ''' ApplyReverseScaleToValue check against these rather than
        ''' AbsoluteMinimum/AbsoluteMaximum.
        ''' </summary>
        Public ReadOnly Property AbsoluteMinimumBase() As Double
            Get
                If (m_CustomLimits Is Nothing) Then
                    Return m_TypeLimits.MinimumBase
                Else
                    If m_CustomLimits.MinimumBase > m_TypeLimits.MinimumBase Then
                        Return m_CustomLimits.MinimumBase
                    Else
                        Return m_TypeLimits.MinimumBase
                    End If
                End If
            End Get
        End Property

        Public ReadOnly Property AbsoluteMaximumBase() As Double
            Get
                If (m_CustomLimits Is Nothing) Then
                    Return m_TypeLimits.MaximumBase
                Else
                    If m_CustomLimits.MaximumBase < m_TypeLimits.MaximumBase Then
                        Return m_CustomLimits.MaximumBase
                    Else
                        Return m_TypeLimits.MaximumBase
                    End If
                End If
            End Get
        End Property

        Public ReadOnly Property Scale() As ScaleInfo Implements IScalable.Scale
            Get
                Return m_Scale
            End Get
        End Property

        Public Overridable ReadOnly Property Signed() As Boolean
            Get
                Return Me.NodeInfo.Signed
            End Get
        End Property

        Public Property BaseValue() As Object
            Get
                ' Goes through the base implementation, bypassing this class's GetValue override
                ' and its format conversion; non-character values come back as Double.
                If Me.NodeInfo.Type = NodeType.UnsignedChar Then
                    Return MyBase.GetValue()
                End If
                Return CDbl(MyBase.GetValue())
            End Get
            Set(ByVal value As Object)
                Dim entity = OwnerEntity
                If Format IsNot Nothing AndAlso Format.ConversionInfo IsNot Nothing Then
                    If IsRoot Then
                        ' The incoming value passes through the format's ConvertValueFromBase
                        ' before it is stored; a non-root node has its conversion selected by
                        ' FullName.
                        value = Format.ConversionInfo.ConvertValueFromBase(CDbl(value))
                    Else
                        value = Format.ConversionInfo.ConvertValueFromBase(CDbl(value), FullName)
                    End If
                End If
                MyBase.SetValue(value)
            End Set
        End Property

        Public Overrides ReadOnly Property IsStructure() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Integer types get limits by scaling the raw minimum and maximum without rounding, e.g. 0
        ''' and 255 with scale (1, -1, 0) give about 0 .. 25.5; Float and DoubleFloat ignore minimum
        ''' and maximum and take the full Single or Double range, but still keep the given scale.
        ''' </summary>
        Public Sub New(ByVal parent As TreeNodeBase, ByVal nodeInfo As NodeInfo, ByVal minimum As Integer, ByVal maximum As Integer, ByVal scaleA As Integer, ByVal scaleB As Integer, ByVal scaleC As Integer)
            MyBase.New(parent, nodeInfo)

            m_Scale = New ScaleInfo(scaleA, scaleB, scaleC)
            If nodeInfo.Type = NodeType.Float OrElse nodeInfo.Type = NodeType.DoubleFloat Then
                If (nodeInfo.Type = NodeType.Float) Then
                    m_TypeLimits = New Limit(Single.MinValue, Single.MaxValue, True, Me)
                Else
                    m_TypeLimits = New Limit(Double.MinValue, Double.MaxValue, True, Me)
                End If
            Else
                m_TypeLimits = New Limit(ApplyScaleToValue(minimum, False), ApplyScaleToValue(maximum, False), True, Me)
            End If

        End Sub

        Public Sub New(ByVal parent As TreeNodeBase, ByVal nodeInfo As NodeInfo, ByVal minimum As Double, ByVal maximum As Double)
            MyBase.New(parent, nodeInfo)

            ' The identity scale computes (v + 0) * 1 * 10^0, so stored integers equal the values
            ' and the limits are used as given.
            m_Scale = New ScaleInfo(1, 0, 0)
            m_TypeLimits = New Limit(minimum, maximum)
        End Sub

        Protected Sub New(ByVal parent As TreeNodeBase, ByVal nodeInfo As NodeInfo, ByVal scaledMinimum As Double, ByVal scaledMaximum As Double, ByVal scale As ScaleInfo)
            MyBase.New(parent, nodeInfo)
            ' Limits are taken as already scaled and the ScaleInfo instance is kept by reference,
            ' which lets InternalClone copy limits and scale without scaling them again.
            m_TypeLimits = New Limit(scaledMinimum, scaledMaximum, True, Me)
            m_Scale = scale
        End Sub

        Public Sub AssignMinimumValue()
            ' Starts the value at 0 when the type minimum is 0 or below, otherwise at that
            ' minimum: -40 gives 0 and 5 gives 5. Because this goes through AssignValueLeaf, the
            ' value is validated, written and may raise ValueChanged.
            If (m_TypeLimits.Minimum <= 0) Then
                AssignValueLeaf(0)
            Else
                AssignValueLeaf(m_TypeLimits.Minimum)
            End If
        End Sub

        Friend Overrides Function InternalClone(ByVal owner As TreeNodeBase) As TreeNodeBase
            ' The clone gets the type limits' base values and the same scale instance; this
            ' constructor receives no custom limits.
            Dim clone = New ScalarTreeNode(owner, Me.NodeInfo, m_TypeLimits.MinimumBase, m_TypeLimits.MaximumBase, m_Scale)
            CopyProperties(clone)
            ' A starting value is written into the clone's raw holder before Save, and
            ' MarkAsUninitialized runs last, so the clone holds a valid minimum while being marked
            ' uninitialized.
            clone.AssignMinimumValue()
            clone.RawValueHolder.Save()
            clone.RawValueHolder.MarkAsUninitialized()
            Return clone
        End Function

        Protected Overrides Function GetValueFromStoredRawValue() As Object
            ' Takes exactly NodeInfo.Size bytes at this node's ByteOffset and decodes them with
            ' scaling, giving a value before any format conversion.
            Return InternalGetValueFromRawValue(Me.RawValueHolder.GetBytes(ByteOffset, Me.NodeInfo.Size), True)
        End Function

        Protected Overridable Function InternalGetValueFromRawValue(ByVal rawValue As Byte(), ByVal applyScaling As Boolean) As Object
            If Me.NodeInfo.Type = NodeType.Float Then
                ' Float values are stored most significant byte first; they are copied into a
                ' four-byte buffer and reversed into the order BitConverter reads on little-endian
                ' machines.
                Dim singleBytes = New Byte(3) {}
                Array.Copy(rawValue, singleBytes, rawValue.Length)
                Array.Reverse(singleBytes)
                Return BitConverter.ToSingle(singleBytes, 0)
            End If

            If Me.NodeInfo.Type = NodeType.UnsignedChar Then
                ' Inside an array, a character node decodes to a Char, and a zero byte decodes to
                ' an empty string so the array reads as text; anywhere else the Byte itself is
                ' returned, and no scaling is applied.
                If Me.Parent IsNot Nothing AndAlso TypeOf Me.Parent Is ArrayTreeNode Then
                    If rawValue(0) = 0 Then Return String.Empty
                    Return Convert.ToChar(rawValue(0))
                End If
                Return rawValue(0)
            End If

            Dim result As Long = 0


            ' Big-endian assembly: Size 2 with bytes 01 2C gives (1 << 8) + 44 = 300; a shorter
            ' array ends the loop early, as if the missing trailing bytes were zero.
            For i As Integer = 0 To Me.NodeInfo.Size - 1
                If i >= rawValue.Length Then Exit For
                result += CLng(rawValue(i)) << (8 * (Me.NodeInfo.Size - i - 1))
            Next

            ' Two's-complement sign fix: Size 1 with byte 200 gives maxValue 256; since 200 >=
            ' 128, the result is -(256 - 200) = -56.
            If Me.Signed Then
                Dim maxValue = CLng(Math.Pow(2, Me.NodeInfo.Size * 8))
                If (result >= maxValue / 2) Then
                    result = -(maxValue - result)
                End If
            End If

            If applyScaling Then
                Return ApplyScaleToValue(result, True)
            End If

            Return result
        End Function

        Protected Overrides Function GetRawValueFromValue(ByVal value As Object) As Byte()
            If Me.NodeInfo.Type = NodeType.Float Then
                ' Float is written as four bytes in the reverse of BitConverter's order, matching
                ' the decode above.
                Dim bytes = BitConverter.GetBytes(CSng(value))
                Array.Reverse(bytes)
                Return bytes
            ElseIf Me.NodeInfo.Type = NodeType.UnsignedChar Then
                ' Character values become their byte code, and an empty string is written as 0;
                ' that number still goes through the reverse scale below.
                If TypeOf value Is String AndAlso String.IsNullOrEmpty(CStr(value)) Then
                    value = 0
                Else
                    value = Convert.ToByte(Convert.ToChar(value))
                End If
            End If

            Dim bytesOfValue = New Byte(Me.NodeInfo.Size - 1) {}

            ' Converts to the stored integer and writes its low Size bytes most significant first:
            ' 300 in Size 2 gives 01 2C, and -56 in Size 1 gives 200, because only the low 8 bits
            ' of each shift are kept.
            Dim numbers = ApplyReverseScaleToValue(CDbl(value))

            For i As Integer = 0 To Me.NodeInfo.Size - 1
                bytesOfValue(Me.NodeInfo.Size - i - 1) = CByte(numbers >> (i * 8) And 255)
            Next

            Return bytesOfValue
        End Function

        Protected Function ApplyScaleToValue(ByVal value As Double, ByVal truncate As Boolean) As Double
            Return ScaleInfo.ApplyScaleToValue(value, m_Scale, truncate)
        End Function

        Protected Function ApplyReverseScaleToValue(ByVal value As Double) As Integer
            ' CInt rounds to the nearest Integer, with halves going to even.
            Dim returnValue As Integer = CInt(ScaleInfo.ApplyReverseScaleToValue(value, m_Scale))

            Dim min As Double = ScaleInfo.ApplyReverseScaleToValue(Me.AbsoluteMinimumBase, m_Scale)
            Dim max As Double = ScaleInfo.ApplyReverseScaleToValue(Me.AbsoluteMaximumBase, m_Scale)

            ' Rounding can push the result one step past the effective base range, and each check
            ' moves it back by one. With scale (1, -1, 0) and base minimum 0.04, the value 0.04
            ' reverses to about 0.4; CInt gives 0, which is below the minimum, so the result
            ' becomes 1. Only a single step is ever corrected.
            If (returnValue < min) Then returnValue += 1
            If (returnValue > max) Then returnValue -= 1

            Return returnValue
        End Function

        Friend Overrides Sub AssignValueLeaf(ByVal value As Object)
            ' A missing or empty value becomes the effective minimum, rounded to Integer by CInt.
            If (value Is Nothing) OrElse (TypeOf value Is String) AndAlso [String].IsNullOrEmpty(CStr(value)) Then
                value = CInt(AbsoluteMinimum)
            End If

            If TypeOf value Is String Then
                ' Both '.' and ',' are replaced with the current culture's decimal separator, so
                ' either one is read as the decimal point when the string is later converted.
                value = CStr(value).Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                value = CStr(value).Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            End If

            If Not (Me.NodeInfo.Type = NodeType.UnsignedChar) Then
                ' Late-bound comparisons. A value just outside the range whose text equals the
                ' bound's text is snapped to that bound, which absorbs floating-point differences
                ' that ToString does not show; anything still outside fails in ValidateValue.
                Select Case value
                    Case Is < AbsoluteMinimum
                        If value.ToString() = AbsoluteMinimum.ToString() Then
                            value = AbsoluteMinimum
                        End If
                    Case Is > AbsoluteMaximum
                        If value.ToString() = AbsoluteMaximum.ToString() Then
                            value = AbsoluteMaximum
                        End If
                End Select
            End If

            ValidateValue(value)

            ' The old value is read before the write so the change test at the end compares before
            ' and after.
            Dim oldValue As Object = GetValueReadIfNotRoot()

            If Me.NodeInfo.Type = NodeType.UnsignedChar Then
                If (TypeOf value Is String) AndAlso [String].IsNullOrEmpty(CStr(value)) Then
                    value = CInt(AbsoluteMinimum)
                ElseIf TypeOf value Is String Then
                    value = Convert.ToByte(Convert.ToChar(value))
                Else
                    value = Convert.ToByte(value)
                End If
            Else
                Dim entity = OwnerEntity
                ' Non-character values are converted to base values before encoding, by FullName
                ' for non-root nodes, mirroring GetValue; character values skip this conversion.
                If Format IsNot Nothing AndAlso Format.ConversionInfo IsNot Nothing Then
                    If IsRoot Then
                        value = Format.ConversionInfo.ConvertValueToBase(CDbl(value))
                    Else
                        value = Format.ConversionInfo.ConvertValueToBase(CDbl(value), FullName)
                    End If
                End If
            End If

            ' Writes the encoded bytes, starting at their index 0, at this node's ByteOffset in
            ' the shared holder.
            Me.RawValueHolder.WriteBytes(Me.GetRawValueFromValue(value), 0, ByteOffset, Me.NodeInfo.Size)

            ' ValueChanged is raised only when the value read back after the write differs, so
            ' writing the same value again raises nothing.
            If (oldValue <> Value) Then OnValueChanged(New PropertyValueChangedEventArgs(Me, oldValue, Value))

        End Sub

        Protected Overrides Sub ValidateRawValue(ByVal rawValue As RawValueHolder, ByVal startByteIndex As Integer)
            ' The holder passed in starts at startByteIndex, so this node's bytes sit at
            ' ByteOffset minus that index.
            Dim bytes = rawValue.GetBytes(ByteOffset - startByteIndex, Me.NodeInfo.Size)

            Dim newValueAsDouble As Double

            ' Decoding skips scaling so it is applied once below; a character is checked as its
            ' byte code.
            If Me.NodeInfo.Type = NodeType.UnsignedChar Then
                newValueAsDouble = bytes(0)
            Else
                newValueAsDouble = CDbl(InternalGetValueFromRawValue(bytes, False))
            End If

            ' Non-Float values are scaled with rounding, while Float values are checked as stored.
            If Me.NodeInfo.Type <> NodeType.Float Then
                newValueAsDouble = ApplyScaleToValue(newValueAsDouble, True)
            End If

            ' Checked against base limits before any format conversion: a signed Size 1 byte 200
            ' gives -56, which throws when the base range is 0 .. 100 under the identity scale.
            Dim typeMin = AbsoluteMinimumBase
            Dim typeMax = AbsoluteMaximumBase

            If (newValueAsDouble < typeMin) Or (newValueAsDouble > typeMax) Then
                ' The message names the node only when it has a name.
                If String.IsNullOrEmpty(Name) Then
                    Throw New FieldValueOutOfRangeException(Me, Value, newValueAsDouble, "The value " + CStr(newValueAsDouble) + " is not between " + CStr(typeMin) + " and " + CStr(typeMax) + ".")
                Else
                    Throw New FieldValueOutOfRangeException(Me, Value, newValueAsDouble, "The value " + CStr(newValueAsDouble) + " is not between " + CStr(typeMin) + " and " + CStr(typeMax) + " for the node """ + Me.Name + """.")
                End If
            End If
        End Sub

        Protected Overrides Sub ValidateValue(ByVal value As Object)
            ' The value is passed ByVal, so these normalisations affect only the check;
            ' AssignValueLeaf repeats them for the value it stores.
            If TypeOf value Is String Then
                value = CStr(value).Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                value = CStr(value).Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            End If

            If TypeOf value Is Boolean Then
                ' Booleans are checked as 1 or 0.
                value = Convert.ToInt32(value)
            End If

            ' Checked against the limits' Minimum and Maximum, not the base values that
            ' ValidateRawValue uses.
            Dim absMinValue = AbsoluteMinimum
            Dim absMaxValue = AbsoluteMaximum

            If Me.NodeInfo.Type = NodeType.UnsignedChar Then
                If (TypeOf value Is String) AndAlso [String].IsNullOrEmpty(CStr(value)) Then
                    value = CInt(AbsoluteMinimum)
                ElseIf TypeOf value Is String Then
                    value = Convert.ToByte(Convert.ToChar(value))
                Else
                    value = Convert.ToByte(value)
                End If
            End If

            ' Late-bound comparison on the converted value; a character is compared by its byte
            ' code.
            If value < absMinValue Or value > absMaxValue Then
                If [String].IsNullOrEmpty(Name) Then
                    Throw New FieldValueOutOfRangeException(Me, Value, value, "The value " & value & " is not between " & absMinValue &
                                 " and " & absMaxValue & ".")
                Else
                    Throw New FieldValueOutOfRangeException(Me, Value, value, "The value " & value & " is not between " & absMinValue &
                                 " and " & absMaxValue & " for the node """ & Me.Name & """.")
                End If
            End If
        End Sub

        Friend Overrides Function GetRawValueOfSize(ByVal size As Integer) As Byte()
            If Me.NodeInfo.Type = NodeType.UnsignedChar Then
                Return RawValueHolder.GetRawValueOfSize(RawValue, size)
            End If
            Return RawValueHolder.GetRawValueOfSize(RawValue, size)
        End Function

        Protected Overrides Function GetValue() As Object
            ' Character nodes return the stored object. Other nodes are converted from base values
            ' by the format, by FullName for non-root nodes, so Value reads on the same scale that
            ' AssignValueLeaf converts back with ConvertValueToBase.
            If Me.NodeInfo.Type = NodeType.UnsignedChar Then
                Return MyBase.GetValue()
            End If
            Dim newValue As Double = CDbl(MyBase.GetValue())
            Dim entity = OwnerEntity
            If Format IsNot Nothing AndAlso Format.ConversionInfo IsNot Nothing Then
                If IsRoot Then
                    newValue = Format.ConversionInfo.ConvertValueFromBase(newValue)
                Else
                    newValue = Format.ConversionInfo.ConvertValueFromBase(newValue, FullName)
                End If
            End If
            Return newValue
        End Function

        ' <summary>
        ' Units of the property.
        ' </summary>
        Private ReadOnly Property IPropertyWithUnits_BaseUnits() As Unit Implements IPropertyWithUnits.BaseUnits
            Get
                ' Base units are the owner's units when the owner implements IUnitsHolder,
                ' otherwise Nothing.
                Dim holder = TryCast(Owner, IUnitsHolder)
                If holder IsNot Nothing Then
                    Return holder.Units
                End If
                Return Nothing
            End Get
        End Property

        Private Property IPropertyWithUnits_BaseValue() As Double Implements IPropertyWithUnits.BaseValue
            Get
                ' Reads and writes bypass the format conversion that Value applies.
                Return CDbl(MyBase.GetValue())
            End Get
            Set(ByVal value As Double)
                MyBase.SetValue(value)
            End Set
        End Property

        ' <summary>
        ' Property's value translated into its units
        ' </summary>
        Private ReadOnly Property IPropertyWithUnits_FormattedValue() As String Implements IPropertyWithUnits.FormattedValue
            Get
                ' Text and character values cannot be converted to Double, so they fall back to
                ' ToString.
                If Me.Units IsNot Nothing AndAlso Not (TypeOf Me.Value Is String OrElse TypeOf Me.Value Is Char) Then
                    Return Me.Units.FormatValue(CDbl(Me.Value))
                End If
                Return Me.GetValue().ToString()
            End Get
        End Property

        Private Property Units() As Unit Implements IPropertyWithUnits.Units
            Get
                ' Units are resolved in this order: a per-field entry in the format's conversion
                ' info (keyed by the lower-cased Name, non-root nodes only), then a format-wide
                ' LanguageIndex above 0, then the node's own index and scope.
                Dim index = Me.NodeInfo.LangUnitIndex
                Dim scope As FileScope = Me.NodeInfo.LangUnitScope

                If Format IsNot Nothing AndAlso Format.ConversionInfo IsNot Nothing Then

                    If Not IsRoot AndAlso Format.ConversionInfo.Fields.ContainsKey(Me.Name.ToLower()) Then
                        index = Format.ConversionInfo.Fields(Me.Name.ToLower()).LanguageIndex
                        scope = Format.ConversionInfo.Fields(Me.Name.ToLower()).LanguageScope
                    Else
                        If Format.ConversionInfo.LanguageIndex > 0 Then
                            index = Format.ConversionInfo.LanguageIndex
                            scope = Format.ConversionInfo.LanguageScope
                        End If
                    End If
                End If

                ' Index 0 means no units, even when it came from a per-field entry.
                If index = 0 Then Return UnitsManager.GetUnit(EngineeringUnits.NoUnits)

                Dim unit = LonUnitMappingManager.GetUnit(index, scope, Me.NodeInfo.ProgramId)

                ' When the mapping has no unit, a custom unit is built with the resource string as
                ' both of its arguments.
                If unit Is Nothing Then
                    Dim s = DrfManager.GetResourceString(scope, Me.NodeInfo.ProgramId, index)
                    Return New CustomUnit(s, s)
                End If
                Return unit
            End Get
            Set(ByVal value As Unit)
            End Set
        End Property

        Private Sub ResetUnits() Implements IPropertyWithUnits.ResetUnits
            ' Raises ValueChanged without changing the stored value, using the current value as
            ' both old and new.
            Dim oldValue = CDbl(Me.GetValue())
            OnValueChanged(New PropertyValueChangedEventArgs(Me, oldValue, GetValue()))
        End Sub

        ' <summary>
        ' Specify if the engineering units are frozen.
        ' </summary>
        Private Property FreezeUnits() As Boolean Implements IPropertyWithUnits.FreezeUnits
            Get
                ' Units are never frozen, and setting this has no effect.
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' The units come from the type's format, as the ignored Units setter says, so the
        ''' measurement system leaves them unchanged.
        ''' </summary>
        Private Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem) Implements IPropertyWithUnits.ChangeMeasurementSystem
        End Sub

        ''' <summary>
        ''' Value is held in the format's Units; it is converted from them to the given unit.
        ''' </summary>
        Private Function GetValueForUnit(ByVal unit As Unit) As Object Implements IPropertyWithUnits.GetValueForUnit
            ' Converts from the node's resolved units to the requested unit; if either unit is
            ' missing, the value is returned unconverted.
            If unit IsNot Nothing AndAlso Me.Units IsNot Nothing Then
                Return Me.Units.ConvertValue(CDbl(Me.Value), unit)
            End If
            Return Me.Value
        End Function

        Private Sub SetValueFromUnit(ByVal value As Object, ByVal unit As Unit) Implements IPropertyWithUnits.SetValueFromUnit
            If unit IsNot Nothing AndAlso Me.Units IsNot Nothing Then
                ' Converts into the node's units first, then assigns through Value.
                value = unit.ConvertValue(CDbl(value), Me.Units)
            End If
            Me.Value = value
        End Sub

        ''' <summary>
        ''' Like the BaseValue setter, stores the value without any format conversion.
        ''' </summary>
        Private Sub FastSetBaseValue(ByVal value As Object) Implements IPropertyWithUnits.FastSetBaseValue
            MyBase.SetValue(value)
        End Sub

        ''' <summary>
        ''' The units come from the type's format, as the ignored Units setter says, so this
        ''' leaves them unchanged.
        ''' </summary>
        Private Sub SetBaseUnits(ByVal units As Unit) Implements IPropertyWithUnits.SetBaseUnits
        End Sub

        Private Property MinimumValue() As Double Implements ILimitedValue.MinimumValue
            Get
                ' Reads the effective range. The setter writes into CustomLimits, creating it on
                ' first use; since AbsoluteMinimum takes the higher minimum, a value below the
                ' type minimum leaves the effective range unchanged.
                Return Me.AbsoluteMinimum
            End Get
            Set(ByVal value As Double)
                Me.CustomLimits.Minimum = value
            End Set
        End Property

        Private Property MaximumValue() As Double Implements ILimitedValue.MaximumValue
            Get
                Return Me.AbsoluteMaximum
            End Get
            Set(ByVal value As Double)
                Me.CustomLimits.Maximum = value
            End Set
        End Property

    End Class

End Namespace
