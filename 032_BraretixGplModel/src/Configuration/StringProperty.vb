' Keeps a text setting that is either variable-length or stored in a fixed number of bytes, with a
' current value and a saved baseline. A NumberOfCharacters of -1 selects variable mode. Any other
' value is both the fixed byte length of the binary form and the character limit the setters
' apply. Text is encoded as UTF-8 or, for any other encoding setting, as ASCII, and the serialized
' form is the raw string.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration

    Public Class StringProperty
        Inherits ResourceProperty

        #Region "Private members"

        Private m_Value As String
        Private m_OldValue As String

        ''' <summary>
        ''' -1 means variable length. Changing this later does not shorten a value that is already
        ''' stored.
        ''' </summary>
        Private m_NumberOfCharacters As Integer
        Private m_Encoding As CharacterEncoding = CharacterEncoding.UTF8

        #End Region

        #Region "Public properties"

        Public Overrides ReadOnly Property BinarySize() As Integer
            Get
                If Me.m_NumberOfCharacters = -1 Then
                    ' In variable mode the size follows the current text length in encoded bytes.
                    Return Me.GetBinaryData(Endianness.LittleEndian).Length
                Else
                    ' In fixed mode the count is used directly as a byte count, whatever the
                    ' encoding.
                    Return Me.m_NumberOfCharacters
                End If
            End Get
        End Property

        Public Property NumberOfCharacters() As Integer
            Get
                Return Me.m_NumberOfCharacters
            End Get
            Set(ByVal value As Integer)
                Me.m_NumberOfCharacters = value
            End Set
        End Property

        Public Shadows Property Value() As String
            Get
                Return CStr(MyBase.Value)
            End Get
            Set(ByVal value As String)
                MyBase.Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property ValueType() As Type
            Get
                Return GetType(String)
            End Get
        End Property

        Public Property Encoding() As Braretix.Shared.Tools.CharacterEncoding
            Get
                Return Me.m_Encoding
            End Get
            Set(ByVal value As Braretix.Shared.Tools.CharacterEncoding)
                Me.m_Encoding = value
            End Set
        End Property

        #End Region

        #Region "Constructors"

        Public Sub New(ByVal owner As Object, ByVal name As String)
            ' Without a length, the property starts in variable mode.
            Me.New(owner, name, -1)
        End Sub

        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal numberOfCharacters As Integer)
            MyBase.New(owner, name)

            Me.m_NumberOfCharacters = numberOfCharacters
        End Sub

        #End Region

        #Region "Public methods"

        Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
            If Me.m_NumberOfCharacters = -1 Then
                If String.IsNullOrEmpty(Me.m_Value) Then
                    ' Nothing or an empty string encodes to zero bytes.
                    Return New Byte(-1) {}
                Else
                    If Me.m_Encoding = CharacterEncoding.UTF8 Then
                        Return System.Text.Encoding.UTF8.GetBytes(Me.m_Value)
                    Else
                        Return System.Text.Encoding.ASCII.GetBytes(Me.m_Value)
                    End If
                End If
            Else
                Dim chars() As Byte
                If Not String.IsNullOrEmpty(Me.m_Value) Then
                    If Me.m_Encoding = CharacterEncoding.UTF8 Then
                        chars = System.Text.Encoding.UTF8.GetBytes(Me.m_Value)
                    Else
                        chars = System.Text.Encoding.ASCII.GetBytes(Me.m_Value)
                    End If
                End If
                ' Resizes to exactly NumberOfCharacters bytes. "AB" with 4 becomes {65, 66, 0, 0},
                ' a longer encoding is cut off, and an empty value, whose array is still Nothing,
                ' becomes all zeros.
                ReDim Preserve chars(0 To Me.m_NumberOfCharacters - 1)
                Return chars
            End If
        End Function

        Public Overrides Sub SetBinaryData(ByVal data() As Byte, ByVal endianness As Endianness, ByVal saveAfter As Boolean)
            If Me.Encoding = CharacterEncoding.UTF8 Then
                ' The whole array is decoded and endianness is ignored. Together with the trim
                ' below, fixed-mode padding round-trips, so {65, 66, 0, 0} reads back as "AB".
                Me.m_Value = System.Text.Encoding.UTF8.GetString(data)
            Else
                Me.m_Value = System.Text.Encoding.ASCII.GetString(data)
            End If

            ' Trim null characters.
            Me.m_Value = Me.m_Value.TrimEnd(ChrW(0))

            If saveAfter Then
                Me.Save()
            End If
        End Sub

        Public Overrides Function GetSerializedValue() As String
            ' Returned as stored, with no length limit or encoding applied. SetSerializedValue
            ' likewise stores the string without truncating it and makes it the baseline.
            Return Me.m_Value
        End Function

        Public Overrides Sub SetSerializedValue(ByVal value As String)
            Me.m_Value = value
            Me.Save()
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            Me.m_OldValue = Me.m_Value
        End Sub

        Public Overrides Sub Cancel()
            ' The event reports the discarded value as old and the restored one as new, and it is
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
                ' Always truncate the input string to the maximum number of characters (if defined).
                Dim strValue As String = CStr(value)
                ' Nothing becomes an empty string, so a set never leaves the value as Nothing.
                If strValue Is Nothing Then
                    strValue = String.Empty
                End If
                If Me.NumberOfCharacters >= 0 Then
                    ' The limit counts characters, not encoded bytes. With a limit of 4, "ABCDEF"
                    ' is stored as "ABCD", and a limit of 0 always stores an empty string.
                    Me.m_Value = strValue.Substring(0, Math.Min(strValue.Length, Me.NumberOfCharacters))
                Else
                    Me.m_Value = strValue
                End If
                Me.OnValueChanged(ev)
            End If
        End Sub

        ''' <summary>
        ''' Same truncation as SetValue, but without the read-only check or the equality test, so
        ''' the event is always raised.
        ''' </summary>
        Public Overrides Sub FastSetValue(ByVal value As Object)
            Dim ev As New PropertyValueChangedEventArgs(Me, Me.m_Value, value)
            ' Always truncate the input string to the maximum number of characters (if defined).
            Dim strValue As String = CStr(value)
            If strValue Is Nothing Then
                strValue = String.Empty
            End If
            If Me.NumberOfCharacters >= 0 Then
                Me.m_Value = strValue.Substring(0, Math.Min(strValue.Length, Me.NumberOfCharacters))
            Else
                Me.m_Value = strValue
            End If
            Me.OnValueChanged(ev)
        End Sub

        #End Region

    End Class

End Namespace
