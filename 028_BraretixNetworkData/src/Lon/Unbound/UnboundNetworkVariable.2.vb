' Provides a network variable that is not tied to a device, with its name, format, direction,
' selector and configuration properties held in its own fields. Reading from the server yields an
' empty array, so the value lives only in the root field node. Changing the format or type only
' rebuilds that node, so the raw value is interpreted under the new format. Save commits the root
' node locally and then saves each configuration property. Link lists and monitoring throw
' NotSupportedException.
#Region " Imports "

Imports Braretix.Network.Data.Lon.Drf

#End Region


Namespace Lon.Unbound

    Public Class UnboundNetworkVariable
        Inherits NetworkVariable

#Region " Fields "

        Private m_Name As String
        Private m_Index As Integer
        Private m_ProgrammaticName As String
        Private m_Format As TypeFormatInfo
        Private m_Direction As NetworkVariableDirection
        Private m_StandardTypeIndex As Integer
        Private m_ConfigurationProperties As GenericNetworkObjectCollection(Of IConfigurationProperty)
        Private m_Selector As Integer

#End Region

#Region " Properties "

        Public Overrides Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property Index() As Integer
            Get
                Return m_Index
            End Get
        End Property

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return m_ProgrammaticName
            End Get
        End Property

        Public Overrides ReadOnly Property Format() As TypeFormatInfo
            Get
                Return m_Format
            End Get
        End Property

        ''' <summary>
        ''' Type and Format return the same object, so a ChangeType or ChangeFormat is seen through
        ''' both.
        ''' </summary>
        Public Overrides ReadOnly Property Type() As TypeFormatInfo
            Get
                Return Me.Format
            End Get
        End Property

        Public Overrides ReadOnly Property Direction() As NetworkVariableDirection
            Get
                Return m_Direction
            End Get
        End Property

        Public Overrides ReadOnly Property TypeIndex() As Integer
            Get
                Return m_StandardTypeIndex
            End Get
        End Property

        Public Overrides ReadOnly Property Selector() As Integer
            Get
                Return m_Selector
            End Get
        End Property

        ''' <summary>
        ''' The length is a constant 31 whatever the current format is. Length below returns the
        ''' same value.
        ''' </summary>
        Public Overrides ReadOnly Property MaxLength() As Integer
            Get
                Return 31
            End Get
        End Property

        Public Overrides ReadOnly Property Length() As Integer
            Get
                Return 31
            End Get
        End Property

        Public Overrides ReadOnly Property ConfigurationPropertyName() As String
            Get
                Return String.Empty
            End Get
        End Property

        Public Overrides ReadOnly Property IsChangeableType() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsNci() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsBound() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property ConfigurationProperties() As GenericNetworkObjectCollection(Of IConfigurationProperty)
            Get
                Return m_ConfigurationProperties
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(ByVal format As TypeFormatInfo)
            MyBase.New(Nothing)

            Me.m_Format = format

            ' The collection is created with this variable as its owner and is registered in
            ' SubObjects, like the data entity collection of the unbound container.
            m_ConfigurationProperties = New GenericNetworkObjectCollection(Of IConfigurationProperty)(Me, "Configuration Properties")
            SubObjects.Add(m_ConfigurationProperties)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' No device is behind this variable, so there is never a server value to read.
        ''' </summary>
        Protected Overrides Function GetRawValueFromServer() As Byte()
            Return New Byte() {}
        End Function

        ''' <summary>
        ''' The type changes only through the constructor or the format-change methods.
        ''' </summary>
        Public Overrides Sub RefreshType()
            ' Nothing to do for this implementation
        End Sub

        ''' <summary>
        ''' Used for unsupported variables.  This does not change the data on the back end control, rather it just changes
        ''' the Root Field Definition Node so that the raw value can be correctly interpreted. 
        ''' </summary>
        Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
            ' An equal format leaves the root field node and its value untouched. A different
            ' format makes ResetRootField rebuild the node for the new format.
            If Format <> newFormat Then
                ' Update the type information.
                Me.m_Format = newFormat

                ' Resets the structure type
                ResetRootField()
            End If
        End Sub

        ''' <summary>Change the type of the list items.</summary>
        ''' <param name="newType">Element type to change to.</param>
        ''' <param name="writeSIData">Ignored for unbound variables.</param>
        Public Overrides Sub ChangeType(ByVal newType As TypeFormatInfo, ByVal writeSIData As Boolean)
            ' The writeSIData argument is not used here. The call only goes through the
            ' format-change path.
            ChangeFormat(newType)
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            ' If the root field node was never created, the variable itself saves nothing.
            ' Otherwise force saves the raw value holder even when it has not changed.
            If RootFieldCreated Then
                If force OrElse RootFieldNode.RawValueHolder.HasChanged() Then
                    RootFieldNode.RawValueHolder.Save()
                End If
            End If

            ' Every configuration property is saved whether or not the variable's own value
            ' changed.
            For Each configurationProperty As IConfigurationProperty In ConfigurationProperties
                configurationProperty.Save()
            Next
        End Sub

        Public Overrides Function GetHubList(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
            Throw New NotSupportedException("GetHubList is not supported yet.")
        End Function

        Public Overrides Function GetTargetList(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
            Throw New NotSupportedException("GetTargetList is not supported yet.")
        End Function

        Public Overrides Sub StartMonitoring()
            Throw New NotSupportedException("Monitoring variables is not supported yet.")
        End Sub

        Public Overrides Sub StopMonitoring()
            Throw New NotSupportedException("Monitoring variables is not supported yet.")
        End Sub

        Public Overrides Sub ResetFormat()
            ChangeFormat(Nothing)
        End Sub

        Public Overrides Sub Rename(ByVal name As String, ByVal force As Boolean)
            ' Both branches end with the same name. The difference is that force runs the setter
            ' even when the name is already equal.
            If force Then
                Me.Name = name
            Else
                If name <> Me.Name Then
                    Me.Name = name
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace
