' Keeps a single true/false setting as a current value plus a saved baseline. The setters change
' the current value and raise change events, Save copies it into the baseline, Cancel restores the
' baseline, and HasChanged compares the two. The binary form is exactly one byte, and the text
' form is "1" or "0".
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration

    Public Class BooleanProperty
        Inherits ResourceProperty

        #Region "Private members"

        ''' <summary>
        ''' The current value; m_OldValue is the value at the last Save and is what Cancel returns
        ''' to.
        ''' </summary>
        Private m_Value As Boolean
        Private m_OldValue As Boolean

        #End Region

        #Region "Public properties"

        Public Overrides ReadOnly Property BinarySize() As Integer
            Get
                Return 1
            End Get
        End Property

        Public Shadows Property Value() As Boolean
            Get
                Return CBool(MyBase.Value)
            End Get
            Set(ByVal value As Boolean)
                MyBase.Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property ValueType() As Type
            Get
                Return GetType(Boolean)
            End Get
        End Property

        #End Region

        #Region "Constructor"

        Public Sub New(ByVal owner As Object, ByVal name As String)
            MyBase.New(owner, name)
        End Sub

        #End Region

        #Region "Public methods"

        ''' <summary>
        ''' True gives the byte 1, and false gives the single byte 0, since New Byte(0) {} has one
        ''' element.
        ''' </summary>
        Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
            If Me.m_Value Then
                Return {1}
            Else
                Return New Byte(0) {}
            End If
        End Function

        Public Overrides Sub SetBinaryData(ByVal data() As Byte, ByVal endianness As Endianness, ByVal saveAfter As Boolean)
            ' Only the first byte is read, and any nonzero byte counts as true.
            Me.m_Value = (data(0) <> 0)
            If saveAfter Then
                Me.Save()
            End If
        End Sub

        Public Overrides Function GetSerializedValue() As String
            Return CStr(IIf(Me.m_Value, "1", "0"))
        End Function

        Public Overrides Sub SetSerializedValue(ByVal value As String)
            ' Parsed as an integer, so "0" gives false and "2" gives true. The loaded value then
            ' becomes the baseline, so HasChanged is false afterwards.
            Me.m_Value = (CInt(value) <> 0)
            Me.Save()
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            Me.m_OldValue = Me.m_Value
        End Sub

        Public Overrides Sub Cancel()
            ' The event carries the discarded value as old and the restored one as new, and it is
            ' raised only when the two differ.
            If Me.HasChanged() Then
                Dim ev As New PropertyValueChangedEventArgs(Me, Me.m_Value, Me.m_OldValue)
                Me.m_Value = Me.m_OldValue
                Me.OnValueChanged(ev)
            Else
                Me.m_Value = Me.m_OldValue
            End If
        End Sub

        Public Overrides Function HasChanged() As Boolean
            Return Not Object.Equals(Me.m_Value, Me.m_OldValue)
        End Function

        #End Region

        #Region "Protected methods"

        Protected Overrides Function GetValue() As Object
            Return Me.m_Value
        End Function

        Protected Overrides Sub SetValue(ByVal value As Object)
            If Me.IsReadOnly Then
                Throw New InvalidOperationException(String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", Me.Name, Me.Owner.GetType()))
            End If
            If Me.m_Value <> value Then
                Dim ev As New PropertyValueChangedEventArgs(Me, Me.m_Value, value)
                Me.m_Value = CBool(value)
                Me.OnValueChanged(ev)
            End If
        End Sub

        ''' <summary>
        ''' Unlike SetValue, this skips the read-only check and the equality test, so the change
        ''' event is raised even when the value stays the same.
        ''' </summary>
        Public Overrides Sub FastSetValue(ByVal value As Object)
            Dim ev As New PropertyValueChangedEventArgs(Me, Me.m_Value, value)
            Me.m_Value = CBool(value)
            Me.OnValueChanged(ev)
        End Sub

        #End Region

    End Class

End Namespace
