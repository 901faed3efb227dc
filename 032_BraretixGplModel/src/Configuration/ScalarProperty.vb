' Holds one numeric setting as a Double alongside a saved copy, and converts it to and from a
' fixed-width binary form and an invariant-culture string according to its scalar type. SetType
' fixes the byte width that the binary methods and BinarySize use. Writes through SetValue or
' FastSetValue pass through AssignValue, which range-checks the value and casts it to the declared
' type before the change event is raised. Save copies the current value into the saved copy and
' Cancel restores it, so HasChanged always compares against the last Save.
Imports System.ComponentModel
Imports System.Globalization
Imports Braretix.Gpl.Model.Information
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration

    <System.Diagnostics.DebuggerDisplay("Name: {Name}, Type: {GetType().Name}, DataType:{Type}, Value: {Value}")> _
    Public Class ScalarProperty
        Inherits ResourceProperty

#Region "Fields"

        ''' <summary>
        ''' Every type is stored as a Double, including the integer types, so 64-bit integers above
        ''' 2^53 lose precision here.
        ''' </summary>
        Private m_Value As Double

        ''' <summary>
        ''' Value as of the last Save, used by HasChanged and Cancel as the baseline.
        ''' </summary>
        Private m_OldValue As Double

        ''' <summary>
        ''' Byte width of the binary form. Only SetType writes it, and it stays 0 if the type is not
        ''' one SetType lists.
        ''' </summary>
        Private m_Size As Integer

        Private m_Type As ScalarPropertyType

#End Region

#Region "Ctors"

        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal type As ScalarPropertyType)
            MyBase.New(owner, name)
            ' Sets the type and its byte width together, after the base constructor has stored the
            ' owner and name.
            SetType(type)
        End Sub

#End Region

#Region "Methods"

        Public Overrides Function GetBinaryData(ByVal endianness As Braretix.Shared.Tools.Endianness) As Byte()
            ' Real32Bits is narrowed to Single so that a 4-byte float is written. Integer types
            ' are cast to Long or ULong and written with m_Size as the width.
            Select Case m_Type
                Case ScalarPropertyType.Real32Bits
                    Return BinaryConverter.GetBytes(CType(m_Value, Single), endianness)
                Case ScalarPropertyType.Real64Bits
                    Return BinaryConverter.GetBytes(m_Value, endianness)
                Case ScalarPropertyType.SignedInteger8Bits, ScalarPropertyType.SignedInteger16Bits, ScalarPropertyType.SignedInteger32Bits, ScalarPropertyType.SignedInteger64Bits
                    ' CType rounds a fractional Double to the nearest even integer, so 2.5 becomes
                    ' 2. This matters when the value was set through SetSerializedValue, which
                    ' skips AssignValue.
                    Return BinaryConverter.GetBytes(CType(m_Value, Long), m_Size, endianness)
                Case ScalarPropertyType.UnsignedInteger8Bits, ScalarPropertyType.UnsignedInteger16Bits, ScalarPropertyType.UnsignedInteger32Bits, ScalarPropertyType.UnsignedInteger64Bits
                    Return BinaryConverter.GetBytes(CType(m_Value, ULong), m_Size, endianness)
                Case Else
                    Throw New NotSupportedException("The ScalarPropertyType:" & m_Type.ToString & " is not supported.")
            End Select
        End Function

        Public Overrides Sub SetBinaryData(ByVal data As Byte(), ByVal endianness As Braretix.Shared.Tools.Endianness, ByVal saveAfter As Boolean)
            ' Integer types read m_Size bytes from offset 0. The new value replaces m_Value
            ' without a range check or a ValueChanged event, and it only becomes the saved value
            ' when saveAfter is True.
            Select Case m_Type
                Case ScalarPropertyType.Real32Bits
                    m_Value = BinaryConverter.ToSingle(data, endianness)
                Case ScalarPropertyType.Real64Bits
                    m_Value = BinaryConverter.ToDouble(data, endianness)
                Case ScalarPropertyType.SignedInteger8Bits, ScalarPropertyType.SignedInteger16Bits, ScalarPropertyType.SignedInteger32Bits, ScalarPropertyType.SignedInteger64Bits
                    m_Value = BinaryConverter.ToInt64(data, 0, m_Size, endianness)
                Case ScalarPropertyType.UnsignedInteger8Bits, ScalarPropertyType.UnsignedInteger16Bits, ScalarPropertyType.UnsignedInteger32Bits, ScalarPropertyType.UnsignedInteger64Bits
                    m_Value = BinaryConverter.ToUInt64(data, 0, m_Size, endianness)
                Case Else
                    Throw New NotSupportedException("The ScalarPropertyType:" & m_Type.ToString & " is not supported.")
            End Select

            If saveAfter Then Save()
        End Sub

        Private Sub SetType(ByVal type As ScalarPropertyType)
            m_Type = type
            ' An unlisted type still sets m_Type but leaves m_Size at its previous value.
            Select Case type
                Case ScalarPropertyType.UnsignedInteger8Bits, ScalarPropertyType.SignedInteger8Bits
                    m_Size = 1
                Case ScalarPropertyType.UnsignedInteger16Bits, ScalarPropertyType.SignedInteger16Bits
                    m_Size = 2
                Case ScalarPropertyType.UnsignedInteger32Bits, ScalarPropertyType.SignedInteger32Bits
                    m_Size = 4
                Case ScalarPropertyType.UnsignedInteger64Bits, ScalarPropertyType.SignedInteger64Bits
                    m_Size = 8
                Case ScalarPropertyType.Real32Bits
                    m_Size = 4
                Case ScalarPropertyType.Real64Bits
                    m_Size = 8
            End Select
        End Sub

        Public Overrides Function GetSerializedValue() As String
            ' Uses the invariant culture so the text round-trips through SetSerializedValue
            ' regardless of the current locale; for example, 1.5 is always written as 1.5.
            Return m_Value.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Overrides Sub SetSerializedValue(value As String)
            ' Any casing of "nan" is mapped to NaN. Parsed text goes straight into m_Value,
            ' skipping AssignValue's range check and integer cast and raising no event. Save then
            ' makes the loaded value the baseline.
            If String.Equals(value, "nan", StringComparison.InvariantCultureIgnoreCase) Then
                m_Value = Double.NaN
            Else
                m_Value = Double.Parse(value, CultureInfo.InvariantCulture)
            End If
            Save()
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            ' The force flag has no effect here; saving just copies the current value into the
            ' baseline.
            m_OldValue = m_Value
        End Sub

        Public Overrides Sub Cancel()
            If HasChanged() Then

                ' The event arguments are built before the restore, so they carry the value being
                ' discarded as the old value and the saved value as the new one.
                Dim args As New PropertyValueChangedEventArgs(Me, m_Value, m_OldValue)
                m_Value = m_OldValue
                OnValueChanged(args)
            Else
                m_Value = m_OldValue
            End If

        End Sub

        Public Overrides Function HasChanged() As Boolean
            ' Object.Equals boxes both Doubles, and Double.Equals treats NaN as equal to NaN. A
            ' NaN that was saved as NaN therefore counts as unchanged, unlike with the <>
            ' comparison in SetValue.
            Return Not Object.Equals(m_Value, m_OldValue)
        End Function

        Protected Overrides Function GetValue() As Object
            Return m_Value
        End Function

        Protected Function GetOldValue() As Object
            Return m_OldValue
        End Function

        Protected Overrides Sub SetValue(ByVal value As Object)
            If IsReadOnly Then Throw New InvalidOperationException(String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", Name, Owner.GetType))
            ' Strings are converted with the invariant culture, so "1.5" becomes 1.5 in any
            ' locale.
            If TypeOf (value) Is String Then value = Convert.ToDouble(value, CultureInfo.InvariantCulture)

            ' This is a late-bound comparison of a Double with an Object. An equal value changes
            ' nothing and raises no event. When the current value is NaN, <> is always true, so
            ' every write raises an event.
            If m_Value <> value Then
                Dim args As New PropertyValueChangedEventArgs(Me, m_Value, value)
                AssignValue(value)
                OnValueChanged(args)
            End If
        End Sub

        Public Overrides Sub FastSetValue(ByVal value As Object)
            ' Assigns and raises the event even when the value is unchanged, and it has no
            ' read-only check. AssignValue's range check still applies.
            Dim args As New PropertyValueChangedEventArgs(Me, m_Value, value)
            AssignValue(value)
            OnValueChanged(args)
        End Sub

        Protected Sub FastSetOldValue(ByVal value As Object)
            m_OldValue = value
        End Sub
        ''' <summary>
        ''' Checks the range of the target type and then casts, so m_Value only holds values that
        ''' type can represent. For UnsignedInteger8Bits, 300 or -1 throws, while 2.5 is stored as 2
        ''' because CType rounds to even.
        ''' </summary>
        Private Sub AssignValue(ByVal value As Double)
            Select Case m_Type
                Case ScalarPropertyType.Real32Bits
                    ValidateValueRange(value, Single.MinValue, Single.MaxValue)
                    ' Narrowing to Single stores the nearest Single, so 0.1 is kept as about
                    ' 0.100000001 rather than the Double 0.1.
                    m_Value = CType(value, Single)
                Case ScalarPropertyType.Real64Bits
                    m_Value = value
                Case ScalarPropertyType.SignedInteger8Bits
                    ValidateValueRange(value, SByte.MinValue, SByte.MaxValue)
                    m_Value = CType(value, SByte)
                Case ScalarPropertyType.SignedInteger16Bits
                    ValidateValueRange(value, Int16.MinValue, Int16.MaxValue)
                    m_Value = CType(value, Int16)
                Case ScalarPropertyType.SignedInteger32Bits
                    ValidateValueRange(value, Int32.MinValue, Int32.MaxValue)
                    m_Value = CType(value, Int32)
                Case ScalarPropertyType.SignedInteger64Bits
                    ValidateValueRange(value, Int64.MinValue, Int64.MaxValue)
                    m_Value = CType(value, Int64)
                Case ScalarPropertyType.UnsignedInteger8Bits
                    ValidateValueRange(value, Byte.MinValue, Byte.MaxValue)
                    m_Value = CType(value, Byte)
                Case ScalarPropertyType.UnsignedInteger16Bits
                    ValidateValueRange(value, UInt16.MinValue, UInt16.MaxValue)
                    m_Value = CType(value, UInt16)
                Case ScalarPropertyType.UnsignedInteger32Bits
                    ValidateValueRange(value, UInt32.MinValue, UInt32.MaxValue)
                    m_Value = CType(value, UInt32)
                Case ScalarPropertyType.UnsignedInteger64Bits
                    ValidateValueRange(value, UInt64.MinValue, UInt64.MaxValue)
                    m_Value = CType(value, UInt64)
                Case Else
                    Throw New NotSupportedException("The ScalarPropertyType:" & m_Type.ToString & " is not supported.")
            End Select
        End Sub

        Private Sub ValidateValueRange(ByVal value As Double, ByVal minValue As Double, ByVal maxValue As Double)
            ' NaN fails both comparisons, so this check does not reject it.
            If value < minValue OrElse value > maxValue Then Throw New ArgumentOutOfRangeException(String.Format("The value {0} is not between {1} and {2}.", value, minValue, maxValue))
        End Sub

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property BinarySize As Integer
            Get
                ' This is the width chosen by SetType, for example 2 for either 16-bit integer
                ' type.
                Return m_Size
            End Get
        End Property

        Public Shadows Property Value As Double
            Get
                ' Gives a Double-typed view over the base Value. Reads unbox the base result, and
                ' writes pass through the base setter and so reach SetValue's checks.
                Return CType(MyBase.Value, Double)
            End Get
            Set(ByVal value As Double)
                MyBase.Value = value
            End Set
        End Property

        Public Property Type As ScalarPropertyType
            Get
                Return m_Type
            End Get
            Set(ByVal value As ScalarPropertyType)
                ' Changing the type only resets the type and width. The stored value is neither
                ' re-cast nor range-checked, so it may not fit the new type.
                SetType(value)
            End Set
        End Property

        Public Overrides ReadOnly Property ValueType As System.Type
            Get
                ' Each known type maps to its matching CLR type; anything unlisted reports Int32.
                Select Case m_Type
                    Case ScalarPropertyType.Real32Bits
                        Return GetType(Single)
                    Case ScalarPropertyType.Real64Bits
                        Return GetType(Double)
                    Case ScalarPropertyType.SignedInteger8Bits
                        Return GetType(SByte)
                    Case ScalarPropertyType.SignedInteger16Bits
                        Return GetType(Int16)
                    Case ScalarPropertyType.SignedInteger32Bits
                        Return GetType(Int32)
                    Case ScalarPropertyType.SignedInteger64Bits
                        Return GetType(Int64)
                    Case ScalarPropertyType.UnsignedInteger8Bits
                        Return GetType(Byte)
                    Case ScalarPropertyType.UnsignedInteger16Bits
                        Return GetType(UInt16)
                    Case ScalarPropertyType.UnsignedInteger32Bits
                        Return GetType(UInt32)
                    Case ScalarPropertyType.UnsignedInteger64Bits
                        Return GetType(UInt64)
                    Case Else
                        Return GetType(Int32)
                End Select
            End Get
        End Property

#End Region

    End Class
End Namespace
