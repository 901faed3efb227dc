#Region " Imports "

Imports Braretix.Network.Data.Lon.Drf

#End Region


Namespace Lon.Unbound

    ''' <summary>
    ''' The single element of an UnboundConfigurationProperty. It can pad to a fixed length and can
    ''' use a caller-supplied root node instead of one built from its format.
    ''' </summary>
    Public Class UnboundConfigurationPropertyElement
        Inherits ConfigurationPropertyElement

#Region " Fields "

        Private m_Index As Integer
        Private m_Format As TypeFormatInfo
        Private m_CustomRootFieldNode As TreeNodeBase
        Private m_FixedLength As Integer = -1
        Private m_RawValue As Byte()

#End Region

#Region " Properties "

        Public Overrides ReadOnly Property Index() As Integer
            Get
                ' Read-only implementation, always 0.
            End Get
        End Property

        Public Overrides ReadOnly Property Format() As TypeFormatInfo
            Get
                ' With no format of its own, the element follows the owning property's format.
                If (m_Format Is Nothing) Then
                    Return ConfigurationProperty.Format
                Else
                    Return m_Format
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property RootFieldNode() As TreeNodeBase
            Get
                ' A custom node takes priority and bypasses the lazy tree creation in the base
                ' class.
                If m_CustomRootFieldNode Is Nothing Then
                    Return MyBase.RootFieldNode
                Else
                    Return m_CustomRootFieldNode
                End If
            End Get
        End Property

        Public Property FixedLength() As Integer
            Get
                Return m_FixedLength
            End Get
            Set(ByVal value As Integer)
                m_FixedLength = value
            End Set
        End Property

        Public Overrides Property RawValue() As Byte()
            Get
                If UseLeftBytePadding Then
                    ' With a fixed length set, the value read is adjusted to exactly that many
                    ' bytes, padding on the left according to signedness.
                    Return RawValueHolder.GetRawValueOfSize(RootFieldNode.RawValue, m_FixedLength, True, RootFieldNode.NodeInfo.Signed)
                Else
                    Return RootFieldNode.RawValue
                End If
            End Get
            Set(ByVal value As Byte())
                MyBase.RawValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property Length() As Integer
            Get
                If Me.FixedLength > -1 Then
                    Return Me.FixedLength
                Else
                    Return RootFieldNode.NodeInfo.Size
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property MemoryOffset() As Integer
            Get
                Return 0
            End Get
        End Property

        Protected Overrides ReadOnly Property UseLeftBytePadding() As Boolean
            Get
                ' A fixed length of 0 also enables padding; only negative values disable it.
                Return FixedLength >= 0
            End Get
        End Property

#End Region

#Region " Construction "

        Public Sub New(ByVal configurationProperty As UnboundConfigurationProperty, ByVal index As Integer)
            Me.New(configurationProperty, index, -1)
        End Sub

        Public Sub New(ByVal configurationProperty As UnboundConfigurationProperty, ByVal index As Integer, ByVal fixedLength As Integer)
            MyBase.New(configurationProperty)

            Me.m_Index = index
            Me.m_FixedLength = fixedLength
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' This method is invoked by the refresh method to communicate with the server
        ''' and get the appropriate raw value. (Empty for unbound)
        ''' </summary>
        ''' <param name="forceReadFromDevice">Indicates if the value read from the device should be forced</param>
        ''' <returns>A byte array giving the raw value of the server entity except if
        ''' the value cannot be determined, in this case an empty array must be returned.</returns>
        ''' <remarks>On an UnboundSISDataType, returns an empty array.</remarks>
        Protected Overrides Function GetRawValueFromServer(ByVal forceReadFromDevice As Boolean) As Byte()
            ' With no server to read from, Refresh sets the value to an empty array.
            Return New Byte() {}
        End Function

        ''' <summary>
        ''' Sets the value of the configuration property.
        ''' </summary>
        ''' <param name="value">The new value.</param>
        ''' <remarks>Should only be used by the Data Model</remarks>
        Friend Sub FastSetRawValue(ByVal value As Byte())
            m_RawValue = value
            MyBase.RawValue = value
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            If RootFieldCreated Then
                ' When forced, an unchanged value is saved as well. Nothing is saved while the
                ' tree has not been built.
                If force OrElse HasValueChanged() Then
                    RootFieldNode.RawValueHolder.Save()
                End If
            End If
        End Sub

        Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
            ' Rebuilds the tree only on a real format change, keeping any pending edit via
            ' ResetRootField.
            If Format <> newFormat Then
                ' Update the type information.
                Me.m_Format = newFormat

                ' Resets the structure type
                ResetRootField()
            End If
        End Sub

        Public Overrides Sub ResetFormat()
            ChangeFormat(Nothing)
        End Sub

        Public Sub SetCustomRootFieldNode(ByVal customNode As TreeNodeBase)
            Me.m_CustomRootFieldNode = customNode
        End Sub

        Protected Overrides Sub AfterRootFieldNodeCreated()
            'Set the right Format as on the element.
            m_Format = Format
        End Sub

#End Region

    End Class

End Namespace
