' Holds an enumeration value of type T that is stored as an integer of fixed byte size in a binary
' image and as decimal text when serialized. Edits go through SetValue or FastSetValue and raise
' change events. Save makes the current value the baseline that HasChanged compares against and
' that Cancel restores.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration
    Public Class EnumerationProperty(Of T As Structure)
        Inherits ResourceProperty

        Private m_Value As T
        Private m_OldValue As T
        Private m_InitialValue As T
        ''' <summary>
        ''' Number of bytes the value takes in the binary image. It is fixed by the constructor and
        ''' reported as BinarySize.
        ''' </summary>
        Private m_Size As Integer

        Public Overrides ReadOnly Property BinarySize() As Integer
            Get
                Return m_Size
            End Get
        End Property

        Public Shadows Property Value() As T
            Get
                Return CType(MyBase.Value, T)
            End Get
            Set(ByVal value As T)
                MyBase.Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property ValueType() As System.Type
            Get
                Return GetType(T)
            End Get
        End Property

        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal size As Integer)
            MyBase.New(owner, name)
            Me.m_Size = size
        End Sub

        Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
            ' The enum is boxed and widened to Long, so any underlying integer type can be written
            ' in m_Size bytes.
            Return BinaryConverter.GetBytes(CLng(CObj(Me.m_Value)), Me.m_Size, endianness)
        End Function

        Public Overrides Sub SetBinaryData(ByVal data() As Byte, ByVal endianness As Endianness, ByVal saveAfter As Boolean)
            ' Reads m_Size bytes from offset 0 as a 64-bit integer and converts the result back to
            ' T. The field is assigned directly, so no change event is raised here.
            Me.m_Value = CType(CObj(BinaryConverter.ToInt64(data, 0, m_Size, endianness)), T)
            If saveAfter Then Save()
        End Sub

        Public Overrides Function GetSerializedValue() As String
            ' The text form is the value's Int32 number in invariant culture, so a member with
            ' value 3 becomes "3" whatever the locale.
            Return CType(CObj(Me.m_Value), Integer).ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Overrides Sub SetSerializedValue(ByVal value As String)
            Me.m_Value = CType(CObj([Int32].Parse(value, Globalization.CultureInfo.InvariantCulture)), T)
            ' Saving after parsing makes the loaded value the baseline, so a freshly deserialized
            ' property does not report HasChanged.
            Me.Save()
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            Me.m_OldValue = Me.m_Value
            Me.m_InitialValue = Me.m_Value
        End Sub

        Public Overrides Sub Cancel()
            ' The change event is raised only when there is an unsaved change. Otherwise the
            ' baseline is restored silently.
            If Me.HasChanged = True Then
                Dim prevent As New PropertyValueChangedEventArgs(Me, Me.m_Value, Me.m_InitialValue)
                Me.m_Value = Me.m_InitialValue
                OnValueChanged(prevent)
            Else : Me.m_Value = Me.m_InitialValue
            End If
        End Sub

        Public Overrides Function HasChanged() As Boolean
            Return Not Object.Equals(Me.m_Value, Me.m_OldValue)
        End Function

        Protected Overrides Function GetValue() As Object
            Return Me.m_Value
        End Function

        Protected Overrides Sub SetValue(ByVal value As Object)
            ' Read-only properties reject ordinary assignment. FastSetValue below does not check
            ' this.
            If Me.IsReadOnly Then Throw New System.InvalidOperationException(System.String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", Me.Name, Me.Owner.GetType()))
            ' Assigning an equal value neither stores it nor raises an event.
            If CObj(Me.m_Value) <> value Then
                Dim prevent As New PropertyValueChangedEventArgs(Me, Me.m_Value, value)
                Me.m_Value = CType(value, T)
                OnValueChanged(prevent)
            End If
        End Sub

        Public Overrides Sub FastSetValue(ByVal value As Object)
            ' Skips both the read-only check and the equality check, and always raises a change
            ' event, even when the value is the same.
            Dim prevent As New PropertyValueChangedEventArgs(Me, Me.m_Value, value)
            Me.m_Value = CType(value, T)
            OnValueChanged(prevent)
        End Sub
    End Class
End Namespace
