' Represents one slot of an AX configuration property: its BCS name, its byte offset in the
' property's memory, and an optional format of its own. Values are read and written through the AX
' object server's communication layer, and the last read or seeded value is kept in m_RawValue.
' Element and parent formats interact. The element pins its effective format once its root field
' node exists, and a later change of format resets the root field, so the value is reinterpreted
' with the new layout.
Imports Braretix.Network.Data.Lon.AX.Protocol.ComponentModel
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.ComponentModel

Namespace Lon.AX

    ''' <seealso cref="Braretix.Network.Data.Lon.ConfigurationPropertyElement" />
    Public Class AXConfigurationPropertyElement
        Inherits ConfigurationPropertyElement

        ' Fields the members below read and write.
        Private m_BcsName As String
        Private m_Format As TypeFormatInfo
        Private m_Index As Integer
        Private m_MemoryOffset As Integer
        Private m_RawValue As Byte()

        ''' <summary>
        ''' Computed from the element's current position in the parent's Elements list on every
        ''' read; List.IndexOf gives -1 if the element is no longer in the list.
        ''' </summary>
        Public Overrides ReadOnly Property Index As Integer
            Get
                Return Me.ConfigurationProperty.Elements.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property BcsName As String
            Get
                ' An NCI element linked to a network variable reports that variable's BCS name, so
                ' LinkedNci must be an AXNetworkVariable or the cast throws.
                If (Me.ConfigurationProperty.IsNci AndAlso
                    Me.ConfigurationProperty.LinkedNci IsNot Nothing) Then
                    Return DirectCast(Me.ConfigurationProperty.LinkedNci, AXNetworkVariable).BcsName
                End If

                Return Me.m_BcsName
            End Get
        End Property

        Public Overrides ReadOnly Property Format As TypeFormatInfo
            Get
                ' With no format of its own, the element follows the parent property's format,
                ' including its lazy rebuild and inheritance from a network variable.
                If (Me.m_Format Is Nothing) Then
                    Return Me.ConfigurationProperty.Format
                End If

                Return Me.m_Format
            End Get
        End Property


        Public Overrides ReadOnly Property MemoryOffset As Integer
            Get
                Return Me.m_MemoryOffset
            End Get
        End Property

        Public Sub New(ByVal configurationProperty As AXConfigurationProperty, ByVal index As Integer, ByVal bcsName As String)
            MyBase.New(configurationProperty)
            Me.m_Index = index
            Me.m_BcsName = bcsName
        End Sub

        Public Sub New(ByVal configurationProperty As AXConfigurationProperty, ByVal index As Integer, ByVal bcsName As String, ByVal memoryOffset As Integer)
            MyBase.New(configurationProperty)
            Me.m_Index = index
            Me.m_BcsName = bcsName
            Me.m_MemoryOffset = memoryOffset
        End Sub

        Protected Overrides Function GetRawValueFromServer(ByVal forceReadFromDevice As Boolean) As Byte()
            ' The value read is cached in m_RawValue as well as returned.
            Me.m_RawValue = DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.ReadConfigurationPropertyElementValue(Me, forceReadFromDevice)

            Return Me.m_RawValue
        End Function

        Private Sub SendRawValueToServer()
            DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.WriteConfigurationPropertyElementValue(Me)
        End Sub


        Friend Sub FastSetRawValue(ByVal value As Byte())
            Me.m_RawValue = value
        End Sub

        ''' <summary>
        ''' Writes only when a root field exists and the value changed, unless force is set.
        ''' </summary>
        Public Overrides Sub Save(ByVal force As Boolean)

            If (Not Me.RootFieldCreated) Then
                Exit Sub
            End If

            If (Not force AndAlso Not Me.IsValueChanged()) Then
                'The value hasn't changed, we do not need to save the CP element
                Exit Sub
            End If

            ' The server write comes first, so if it throws, the local value holder is not saved.
            Me.SendRawValueToServer()

            Me.RootFieldNode.RawValueHolder.Save()
        End Sub

        Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)

            'Check for compatibility before changing.
            If (newFormat IsNot Nothing AndAlso
                (newFormat.TypeRootNode Is Nothing OrElse
                 newFormat.TypeRootNode.NodeInfo.Size <> Me.Length)) Then
                Exit Sub
            End If

            ' Compares against the effective format, so ChangeFormat(Nothing) on an element that
            ' has no own format still resets the root field, because the parent's format differs
            ' from Nothing.
            If (Me.Format <> newFormat) Then
                Me.m_Format = newFormat
                Me.ResetRootField()
            End If
        End Sub

        Public Overrides Sub ResetFormat()
            Me.ChangeFormat(Nothing)
        End Sub

        Protected Overrides Sub AfterRootFieldNodeCreated()
            ' Pins the format in use when the root field was built. After this, a change to the
            ' parent's format reaches the element only through the parent's ChangeFormat, which
            ' resets elements whose format differs.
            Me.m_Format = Me.Format
        End Sub

    End Class
End Namespace
