' Holds a byte-array configuration value that is either variable-length (NumberOfBytes = -1) or
' fixed-length, with edit tracking. The current array lives in m_Value and a snapshot in
' m_OldValue. Save copies current to snapshot, HasChanged compares them by content, and Cancel
' copies the snapshot back. Values set through FastSetValue are cut to a fixed length, while
' shorter values are padded only when binary output is produced. Base64 text is the serialized
' form.
Imports System.ComponentModel
Imports System.Linq
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration
    Public Class BinaryProperty
        Inherits ResourceProperty

        Private m_Value() As Byte = New Byte() {}
        ''' <summary>
        ''' Snapshot taken by Save; HasChanged compares against it and Cancel restores from it.
        ''' </summary>
        Private m_OldValue() As Byte = New Byte() {}

#Region "Fields"
        ''' <summary>
        ''' -1 means variable length; any other value is the fixed size of the binary form.
        ''' </summary>
        Private m_NumberOfBytes As Integer

        ''' <summary>
        ''' Filler used by GetBinaryData to extend a short value up to NumberOfBytes.
        ''' </summary>
        Private m_PaddingByte As Byte = &HFF

        Private m_AutoPadding As Boolean = True
#End Region

#Region "Public Properties"
        ''' <summary>
        ''' Variable length reports the current array length; fixed length reports NumberOfBytes,
        ''' however many bytes are actually stored.
        ''' </summary>
        Public Overrides ReadOnly Property BinarySize() As Integer
            Get
                If m_NumberOfBytes = -1 Then
                    Return m_Value.Length
                Else
                    Return m_NumberOfBytes
                End If
            End Get
        End Property


        ''' <summary>
        ''' Defines how many bytes are taken by this byte array when written to or read from a SimpleIO block.
        ''' </summary>
        Public Property NumberOfBytes() As Integer
            Get
                Return m_NumberOfBytes
            End Get
            Set(ByVal value As Integer)
                m_NumberOfBytes = value
            End Set
        End Property

        ''' <summary>
        ''' A blob.
        ''' </summary>
        ''' <value>An array of bytes.</value>
        ''' <returns>An array of bytes.</returns>
        Public Shadows Property Value() As Byte()
            Get
                Return CType(MyBase.Value, Byte())
            End Get
            Set(ByVal value() As Byte)
                ' Nothing is replaced by an empty array, so it is never passed on to the base
                ' setter.
                If (value Is Nothing) Then
                    value = New Byte() {}
                End If

                MyBase.Value = value
            End Set
        End Property


        Public Overrides ReadOnly Property ValueType() As Type
            Get
                Return GetType(Byte())
            End Get
        End Property

        Public Property PaddingByte() As Byte
            Get
                Return m_PaddingByte
            End Get
            Set(ByVal value As Byte)
                m_PaddingByte = value
            End Set
        End Property


        ''' <summary>
        ''' Controls whether to pad the binary content to <see cref="P:Braretix.Gpl.Model.Configuration.BinaryProperty.NumberOfBytes"/> when the property is serialized.
        ''' </summary>
        Public Property AutoPadding() As Boolean
            Get
                Return m_AutoPadding
            End Get
            Set(ByVal value As Boolean)
                m_AutoPadding = value
            End Set
        End Property
#End Region

#Region "Constructors"
        Public Sub New(ByVal owner As Object, ByVal name As String)
            ' Without a size the property is variable-length (-1).
            Me.New(owner, name, -1)
        End Sub

        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal numberOfBytes As Integer)
            MyBase.New(owner, name)
            Me.m_NumberOfBytes = numberOfBytes
        End Sub
#End Region

#Region "Public Methods"

        Public Overrides Function GetBinaryData(endianness As Endianness) As Byte()
            ' Variable-length or unpadded values are returned as the stored array itself, without
            ' copying.
            If (Me.m_NumberOfBytes = -1) OrElse (Not Me.AutoPadding) Then
                Return Me.m_Value
            Else
                Dim data() As Byte = CType(Me.m_Value.Clone, Byte())
                Dim originalLength = data.Length

                ' Works on a clone, so m_Value keeps its length. Example: value {1, 2},
                ' NumberOfBytes 4 and PaddingByte &HFF give {1, 2, &HFF, &HFF}. A value longer
                ' than NumberOfBytes is cut to that length and the loop doesn't run.
                ReDim Preserve data(Me.m_NumberOfBytes - 1)
                For a = originalLength To Me.m_NumberOfBytes - 1
                    data(a) = Me.m_PaddingByte
                Next

                Return data
            End If

        End Function

        ''' <summary>
        ''' Keeps a copy of the bytes and ignores endianness; Nothing becomes empty. With saveAfter
        ''' the new bytes also become the snapshot, so HasChanged reports False.
        ''' </summary>
        Public Overrides Sub SetBinaryData(ByVal data() As Byte, endianness As Endianness, saveAfter As Boolean)
            If (data Is Nothing) Then
                Me.m_Value = New Byte() {}
            Else
                Me.m_Value = CType(data.Clone, Byte())
            End If

            If (saveAfter) Then
                Me.Save()
            End If
        End Sub
        Public Overrides Function GetSerializedValue() As String
            ' Any nonzero length counts as true here, so an empty value serializes as an empty
            ' string rather than as Base64.
            If (Me.m_Value.Length) Then
                Return Convert.ToBase64String(Me.m_Value)
            Else
                Return String.Empty
            End If
        End Function

        Public Overrides Sub SetSerializedValue(ByVal value As String)
            ' Empty text maps back to an empty array, and text that isn't Base64 makes
            ' FromBase64String throw. The loaded value is then saved as the snapshot, so loading
            ' doesn't count as a change.
            If (String.IsNullOrEmpty(value)) Then
                Me.m_Value = New Byte() {}
            Else
                Me.m_Value = Convert.FromBase64String(value)
            End If

            Me.Save()
        End Sub

#End Region

#Region "Protected methods"
        ''' <summary>
        ''' force is ignored. Cloning keeps later in-place edits of m_Value from reaching the
        ''' snapshot.
        ''' </summary>
        Public Overrides Sub Save(ByVal force As Boolean)
            Me.m_OldValue = CType(Me.m_Value.Clone, Byte())
        End Sub

        Public Overrides Sub Cancel()
            ' ValueChanged is raised only when the content differed; the args carry the current
            ' bytes first and the saved bytes second.
            If (Me.HasChanged) Then
                Dim args As New PropertyValueChangedEventArgs(Me, Me.m_Value, Me.m_OldValue)
                Me.m_Value = CType(Me.m_OldValue.Clone, Byte())
                Me.OnValueChanged(args)
            Else
                Me.m_Value = CType(Me.m_OldValue.Clone, Byte())
            End If
        End Sub

        Public Overrides Function HasChanged() As Boolean
            If (Me.m_Value Is Nothing OrElse Me.m_OldValue Is Nothing) Then
                Return (Me.m_Value Is Nothing AndAlso Me.m_OldValue Is Nothing)
            Else
                ' Lengths are compared first, then the bytes one by one.
                If (Me.m_OldValue.Length <> Me.m_Value.Length) Then
                    Return True
                Else
                    Return (Not Me.m_Value.SequenceEqual(Me.m_OldValue))
                End If
            End If
        End Function

        Protected Overrides Function GetValue() As Object
            Return Me.m_Value
        End Function

        Protected Overrides Sub SetValue(ByVal value As Object)
            If (Me.IsReadOnly) Then
                Throw New InvalidOperationException(String.Format("The property ""{0}"" of the object ""{1}"" is readonly.", Me.Name, Me.Owner.GetType()))
            Else
                ' Object.Equals on arrays compares references, so only the very same array
                ' instance is skipped. A different array with equal bytes still goes through
                ' FastSetValue and raises ValueChanged.
                If (Not Object.Equals(Me.m_Value, value)) Then
                    Me.FastSetValue(value)
                End If
            End If
        End Sub

        Public Overrides Sub FastSetValue(ByVal value As Object)
            Dim arrayValue() As Byte

            If (value Is Nothing) Then
                arrayValue = New Byte() {}
            Else
                arrayValue = CType(value, Byte()).Clone
            End If

            ' For a fixed size, a longer value is cut down: NumberOfBytes 2 turns {1, 2, 3} into
            ' {1, 2}. Shorter values are stored as they are and are padded only by GetBinaryData.
            If NumberOfBytes >= 0 AndAlso arrayValue.Length > NumberOfBytes Then
                System.Array.Resize(arrayValue, Math.Min(arrayValue.Length, NumberOfBytes))
            End If

            Dim args As New PropertyValueChangedEventArgs(Me, Me.m_Value, arrayValue)
            Me.m_Value = arrayValue
            Me.OnValueChanged(args)
        End Sub

#End Region

    End Class
End Namespace
