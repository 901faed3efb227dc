' Models a scalar field stored as a run of bits inside one byte of the shared raw value holder,
' located by ByteOffset plus a bit offset and a bit size. Each read extracts those bits with
' GetBits into a single byte, and each write puts them back with WriteBits, so other bits in the
' byte are not written. Values are sign-extended for signed fields and pass through the base class
' scaling in both directions. A one-bit field is exposed as Boolean. Save and Cancel act only on
' this field's bit range.
Imports Braretix.Shared.Properties

Namespace Lon.Drf

    Public Class BitFieldTreeNode : Inherits ScalarTreeNode

#Region "Attributes"
        ''' <summary>
        ''' Set once by the constructors and copied unchanged by InternalClone. Together with
        ''' ByteOffset they locate the field inside the raw buffer.
        ''' </summary>
        Private m_Signed As Boolean
        Private m_BitOffset As Integer
        Private m_BitSize As Integer

#End Region

#Region "Accessors"
        Public ReadOnly Property BitSize As Integer
            Get
                Return m_BitSize
            End Get
        End Property
        Public ReadOnly Property BitOffset As Integer
            Get
                Return m_BitOffset
            End Get
        End Property

        Public Overrides ReadOnly Property Signed() As Boolean
            Get
                Return m_Signed
            End Get
        End Property


        ''' <summary>
        ''' The getter returns a one-byte array holding only this field's extracted bits. The setter
        ''' refuses read-only owner entities and treats the first byte of the given array as the
        ''' field's bits.
        ''' </summary>
        Public Overrides Property RawValue As Byte()
            Get
                PerformInitialRefreshValue()
                Dim bits(0) As Byte
                bits(0) = RawValueHolder.GetBits(ByteOffset, m_BitOffset, m_BitSize)
                Return bits
            End Get
            Set(value As Byte())
                PerformInitialRefreshValue()

                If OwnerEntity IsNot Nothing AndAlso OwnerEntity.ReadOnly Then
                    Throw New InvalidOperationException("The value of the field cannot be modified since the data entity """ & OwnerEntity.Name & """ is read only.")
                End If

                InternalAssignRawValueLeaf(New RawValueHolder(value), 0, True, True)

                If OwnerEntity IsNot Nothing Then OwnerEntity.NotifyValueChanged(EventArgs.Empty)
            End Set

        End Property

        ''' <summary>
        ''' A one-bit field is surfaced as Boolean. AssignValueLeaf and GetRawValueFromValue turn a
        ''' Boolean into an Int32 before scaling, so True maps to 1.
        ''' </summary>
        Public Overrides ReadOnly Property ValueType As System.Type
            Get
                If BitSize = 1 Then
                    Return GetType(Boolean)
                End If
                Return MyBase.ValueType
            End Get
        End Property


#End Region

#Region "Constructors"
        Public Sub New(parent As TreeNodeBase, nodeInfo As NodeInfo, minimum As Integer, maximum As Integer, scaleA As Integer, scaleB As Integer, scaleC As Integer, signed As Boolean, bitOffset As Integer, bitSize As Integer)
            MyBase.New(parent, nodeInfo, minimum, maximum, scaleA, scaleB, scaleC)

            m_Signed = signed
            m_BitOffset = bitOffset
            m_BitSize = bitSize
        End Sub

        ''' <summary>
        ''' Takes limits that are already scaled, plus the scale info itself. InternalClone uses it
        ''' to copy them without rebuilding them from the integer scale factors.
        ''' </summary>
        Private Sub New(parent As TreeNodeBase, nodeInfo As NodeInfo, scaledMinimum As Double, scaledMaximum As Double, scale As ScaleInfo, signed As Boolean, bitOffset As Integer, bitSize As Integer)
            MyBase.New(parent, nodeInfo, scaledMinimum, scaledMaximum, scale)

            m_Signed = signed
            m_BitOffset = bitOffset
            m_BitSize = bitSize
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Appends the bit size, so a three-bit field shows the base text followed by ":3".
        ''' </summary>
        Public Overrides Function Display() As String
            Return MyBase.Display() & ":" & m_BitSize
        End Function

        ''' <summary>
        ''' After properties are copied, the clone is set to its minimum value, that value is saved
        ''' as its baseline, and the clone is then flagged as uninitialized.
        ''' </summary>
        Friend Overrides Function InternalClone(owner As TreeNodeBase) As TreeNodeBase
            Dim node As New BitFieldTreeNode(owner, NodeInfo, TypeLimits.MinimumBase, TypeLimits.MaximumBase, Scale, m_Signed, m_BitOffset, m_BitSize)
            CopyProperties(node)
            node.AssignMinimumValue()
            node.RawValueHolder.Save()
            node.RawValueHolder.MarkAsUninitialized()
            Return node
        End Function

        Protected Overrides Sub AssignRawValueLeaf(rawValue As RawValueHolder, startByteIndex As Integer, performValidation As Boolean)
            InternalAssignRawValueLeaf(rawValue, startByteIndex, performValidation, False)
        End Sub

        ''' <summary>
        ''' An empty source is ignored. In direct mode the source holds just this field's bits in
        ''' its first byte. Otherwise the source is a larger buffer that begins at startByteIndex,
        ''' so the offset is made relative: ByteOffset 5 with startByteIndex 4 reads byte 1 of the
        ''' source.
        ''' </summary>
        Private Sub InternalAssignRawValueLeaf(source As RawValueHolder, startByteIndex As Integer, performValidation As Boolean, isDirectAssignation As Boolean)
            If source.RawValueLength = 0 Then
                Return
            End If

            Dim previousValue = GetValueReadIfNotRoot()
            Dim bits As Byte
            If isDirectAssignation Then
                bits = source.GetBytes(0, 1)(0)
            Else
                bits = source.GetBits(ByteOffset - startByteIndex, m_BitOffset, m_BitSize)
            End If

            ' Validation runs only when the caller asks for it and the global option is on.
            If performValidation AndAlso DrfManager.Options.RawValueValidationEnabled Then
                ValidateValue(bits)
            End If

            RawValueHolder.WriteBits(bits, ByteOffset, m_BitOffset, m_BitSize)

            If previousValue <> Value Then
                OnValueChanged(New PropertyValueChangedEventArgs(Me, previousValue, Value))
            End If
        End Sub

        ''' <summary>
        ''' The incoming value is validated in its displayed form before any conversion to the base
        ''' form. A root node converts without a name, and other nodes pass their own Name to the
        ''' conversion.
        ''' </summary>
        Friend Overrides Sub AssignValueLeaf(newValue As Object)
            ValidateValue(newValue)

            'Convert value from the format to the base
            Dim previousValue = GetValueReadIfNotRoot()

            Dim owner = OwnerEntity
            If Format IsNot Nothing AndAlso Format.ConversionInfo IsNot Nothing Then
                If TypeOf newValue Is Boolean Then
                    newValue = Convert.ToInt32(newValue)
                End If
                If Me.IsRoot Then
                    newValue = Format.ConversionInfo.ConvertValueToBase(newValue)
                Else
                    newValue = Format.ConversionInfo.ConvertValueToBase(newValue, Me.Name)
                End If
            End If

            RawValueHolder.WriteBits(GetRawValueFromValue(newValue)(0), ByteOffset, m_BitOffset, m_BitSize)

            If previousValue <> Value Then
                OnValueChanged(New PropertyValueChangedEventArgs(Me, previousValue, Value))
            End If
        End Sub

        ''' <summary>
        ''' Sealed so that stored values always come from this field's bits, with scaling applied.
        ''' </summary>
        Protected NotOverridable Overrides Function GetValueFromStoredRawValue() As Object
            Dim bits(0) As Byte
            bits(0) = RawValueHolder.GetBits(ByteOffset, m_BitOffset, m_BitSize)
            Return InternalGetValueFromRawValue(bits, True)
        End Function

        ''' <summary>
        ''' A signed field is sign-extended over m_BitSize bits. With size 3, maxPossible is 8, so
        ''' raw 6 (at least 4) becomes -(8-6) = -2, while raw 3 stays 3.
        ''' </summary>
        Protected Overrides Function InternalGetValueFromRawValue(rawValue() As Byte, applyScaling As Boolean) As Object
            Dim intValue As Integer = rawValue(0)

            If Signed Then
                ' Get the maximum possible value
                Dim maxPossible As Integer = CInt(Math.Pow(2, m_BitSize))
                If intValue >= (maxPossible / 2) Then
                    intValue = -(maxPossible - intValue)
                End If
            End If

            If applyScaling Then
                Return ApplyScaleToValue(intValue, True)
            End If

            Return intValue
        End Function


        ''' <summary>
        ''' The scaling is undone first, and a negative signed result is masked to the field width.
        ''' With size 3, -2 And 7 gives 6, the inverse of the sign extension in
        ''' InternalGetValueFromRawValue.
        ''' </summary>
        Protected Overrides Function GetRawValueFromValue(value As Object) As Byte()
            Dim bits(0) As Byte
            If TypeOf value Is Boolean Then
                value = Convert.ToInt32(value)
            End If
            Dim v As Integer = ApplyReverseScaleToValue(value)
            If Signed AndAlso v < 0 Then v = v And ((1 << m_BitSize) - 1)
            bits(0) = CByte(v)
            Return bits
        End Function


        ''' <summary>
        ''' The force flag is not used; only this field's bit range is saved.
        ''' </summary>
        Public Overrides Sub Save(force As Boolean)
            RawValueHolder.SaveBits(ByteOffset, m_BitOffset, m_BitSize)
        End Sub
        ''' <summary>
        ''' The previous value is read only when the holder is initialized. A cancel on an
        ''' uninitialized field restores the bits and raises no events.
        ''' </summary>
        Public Overrides Sub Cancel()
            Dim previousValue As Object = Nothing
            If RawValueHolder.Initialized Then
                previousValue = Value
            End If
            RawValueHolder.CancelBits(ByteOffset, m_BitOffset, m_BitSize)
            If RawValueHolder.Initialized Then
                If previousValue <> Value Then
                    OnValueChanged(New PropertyValueChangedEventArgs(Me, previousValue, Value))
                End If

                If OwnerEntity IsNot Nothing AndAlso previousValue <> Value Then
                    OwnerEntity.NotifyValueChanged(EventArgs.Empty)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Built from RawValue, so it goes through the initial refresh and starts from the single
        ''' extracted byte.
        ''' </summary>
        Friend Overrides Function GetRawValueOfSize(size As Integer) As Byte()
            Return RawValueHolder.GetRawValueOfSize(Me.RawValue, size)
        End Function

#End Region

    End Class
End Namespace
