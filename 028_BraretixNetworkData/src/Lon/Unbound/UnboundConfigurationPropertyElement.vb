' One in-memory element of an UnboundConfigurationProperty. Its value never comes from a server,
' because GetRawValueFromServer returns an empty array; the value is kept in the root field node's
' raw value holder. The element can override its parent's format, replace the root field node with
' a custom one, and force a fixed byte length. With a fixed length set, RawValue passes the root
' node's bytes to RawValueHolder.GetRawValueOfSize with that length, the left-padding flag and the
' node's signedness. Save writes through the root node's holder only when the root field exists,
' and then only if saving is forced or the value changed.
Imports Braretix.Network.Data.Lon.Drf


Namespace Lon.Unbound
    ''' <summary>
    ''' Represents a standalone configuration property element to read/write type and value through the <see cref="Drf.RawValueHolder" /> object.
    ''' </summary>
    Public Class UnboundConfigurationPropertyElement
        Inherits ConfigurationPropertyElement

        ' Fields the members below read and write.
        Private m_Index As Integer
        Private m_RawValue As Byte()

#Region "Fields"

        Private m_Format As TypeFormatInfo
        Private m_CustomRootFieldNode As TreeNodeBase
        ''' <summary>
        ''' -1 means no fixed length; 0 or more turns on left padding in RawValue.
        ''' </summary>
        Private m_FixedLength As Integer = -1

#End Region

#Region "Properties"

        ''' <summary>
        ''' Always 0, the single position this element takes in its property.
        ''' </summary>
        Public Overrides ReadOnly Property Index() As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Uses the element's own format first, then the owning property's format; if neither is
        ''' set, the result is Nothing.
        ''' </summary>
        Public Overrides ReadOnly Property Format() As TypeFormatInfo
            Get
                If Me.m_Format Is Nothing Then
                    Return Me.ConfigurationProperty.Format
                Else
                    Return m_Format
                End If
            End Get
        End Property

        ''' <summary>
        ''' A custom node replaces the base root field node everywhere this element reads it,
        ''' including Length, RawValue and Save.
        ''' </summary>
        Public Overrides ReadOnly Property RootFieldNode() As TreeNodeBase
            Get
                If Me.m_CustomRootFieldNode Is Nothing Then
                    Return MyBase.RootFieldNode()
                Else
                    Return Me.m_CustomRootFieldNode
                End If
            End Get
        End Property

        Public Property FixedLength() As Integer
            Get
                Return Me.m_FixedLength
            End Get
            Set(ByVal value As Integer)
                Me.m_FixedLength = value
            End Set
        End Property

#Region "Property 'RawValue'"

        Public Overrides Property RawValue() As Byte()
            Get
                ' For example, with a fixed length of 4 and a 2-byte root value, GetRawValueOfSize
                ' is asked for 4 bytes. Without a fixed length the root node's bytes are returned
                ' unchanged.
                If Me.UseLeftBytePadding Then
                    Return RawValueHolder.GetRawValueOfSize(Me.RootFieldNode.RawValue, Me.m_FixedLength, True, Me.RootFieldNode.NodeInfo.Signed)
                End If
                Return Me.RootFieldNode.RawValue
            End Get
            Set(ByVal value As Byte())
                ' Writes pass to the base class as given; no fixed-length handling is applied on
                ' the way in.
                MyBase.RawValue = value
            End Set
        End Property


#End Region

        ''' <summary>
        ''' Same rule as UnboundConfigurationProperty.Length: a fixed length of 0 or more wins over
        ''' the node's size.
        ''' </summary>
        Public Overrides ReadOnly Property Length() As Integer
            Get
                If Me.FixedLength > -1 Then
                    Return Me.FixedLength
                Else
                    Return Me.RootFieldNode.NodeInfo.Size
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property MemoryOffset() As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' True for any fixed length of 0 or more, including 0.
        ''' </summary>
        Protected Overrides ReadOnly Property UseLeftBytePadding() As Boolean
            Get
                Return m_FixedLength >= 0
            End Get
        End Property

#End Region

#Region "Methods"

        Public Sub New(ByVal configurationProperty As UnboundConfigurationProperty, ByVal index As Integer)

            Me.New(configurationProperty, index, -1)

        End Sub

        Public Sub New(ByVal configurationProperty As UnboundConfigurationProperty, ByVal index As Integer, ByVal fixedLength As Integer)

            MyBase.New(configurationProperty)
            Me.m_Index = index
            Me.m_FixedLength = fixedLength
        End Sub

        ''' <summary>
        ''' Returns an empty byte array.
        ''' </summary>
        ''' <returns>An empty byte array.</returns>
        Protected Overrides Function GetRawValueFromServer(ByVal forceReadFromDevice As Boolean) As Byte()
            Return New Byte() {}
        End Function


        ''' <summary>
        ''' Stores the bytes and sets them on the root node, so RawValue returns them.
        ''' </summary>
        Friend Sub FastSetRawValue(ByVal value As Byte())
            Me.m_RawValue = value
            MyBase.RawValue = value
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            ' Without a root field the call does nothing.
            If Me.RootFieldCreated Then
                If force OrElse Me.IsValueChanged Then
                    Me.RootFieldNode.RawValueHolder.Save()
                End If
            End If
        End Sub

        Public Overrides Overloads Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
            ' The root field is reset only when the effective format actually changes. Passing
            ' Nothing makes the element follow the property's format again.
            If Me.Format <> newFormat Then
                Me.m_Format = newFormat
                Me.ResetRootField()
            End If
        End Sub

        Public Overrides Overloads Sub ResetFormat()
            Me.ChangeFormat(Nothing)
        End Sub


        Public Sub SetCustomRootFieldNode(ByVal customNode As TreeNodeBase)
            Me.m_CustomRootFieldNode = customNode
        End Sub

        Protected Overrides Sub AfterRootFieldNodeCreated()
            ' Once the root field node exists, the effective format, possibly inherited from the
            ' property, is copied into m_Format. Later changes to the property's format then no
            ' longer reach this element through the fallback.
            m_Format = Me.Format()
        End Sub

#End Region

    End Class
End Namespace
