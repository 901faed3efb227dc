' A network variable held in memory rather than on a device. It reports fixed metadata, never
' reads from a server, and keeps its value in the root field node's raw value holder. Its format
' is stored locally; ChangeFormat and ChangeType both replace it and reset the root field when the
' new format differs. Save writes the root value when the root field exists and the value has
' changed or saving is forced, then saves each configuration property in its collection. Link
' lists and monitoring throw NotSupportedException.
Imports Braretix.Network.Data.Lon.Drf


Namespace Lon.Unbound
    Public Class UnboundNetworkVariable
        Inherits NetworkVariable

        ' Fields the members below read and write.
        Private m_Direction As NetworkVariableDirection
        Private m_Index As Integer
        Private m_ProgrammaticName As String
        Private m_Selector As Integer
        Private m_StandardTypeIndex As Integer
#Region "Fields"

#Region " Format "

        ''' <summary>
        ''' Set by the constructor or by ChangeFormat. Type returns this same object, so format and
        ''' type always agree.
        ''' </summary>
        Private m_Format As TypeFormatInfo

#End Region

#Region " Configuration Property "

        ''' <summary>
        ''' Created in the constructor and added to SubObjects; Save walks it after saving the
        ''' variable's own value.
        ''' </summary>
        Private m_ConfigurationProperties As GenericNetworkObjectCollection(Of ConfigurationProperty)

#End Region

#End Region

#Region "Properties"

#Region " NetworkVariable "

        Public Overrides Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property
        Private m_Name As String

        Public Overrides ReadOnly Property Index() As Integer
            Get
                Return m_Index
            End Get
        End Property

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return Me.m_ProgrammaticName
            End Get
        End Property

        Public Overrides ReadOnly Property Format() As TypeFormatInfo
            Get
                Return m_Format
            End Get
        End Property

        Public Overrides ReadOnly Property Type() As TypeFormatInfo
            Get
                Return Me.Format
            End Get
        End Property

        Public Overrides ReadOnly Property Direction() As NetworkVariableDirection
            Get
                Return Me.m_Direction
            End Get
        End Property

        Public Overrides ReadOnly Property TypeIndex() As Integer
            Get
                Return Me.m_StandardTypeIndex
            End Get
        End Property

        Public Overrides ReadOnly Property Selector() As Integer
            Get
                Return Me.m_Selector
            End Get
        End Property

        ''' <summary>
        ''' Length and MaxLength are both fixed at 31, whatever the format.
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

        Public Overrides ReadOnly Property ConfigurationProperties() As GenericNetworkObjectCollection(Of ConfigurationProperty)
            Get
                Return m_ConfigurationProperties
            End Get
        End Property

#End Region

#End Region

#Region "Methods"

        Public Sub New()
            Me.New(Nothing)
        End Sub

        Public Sub New(ByVal format As TypeFormatInfo)
            ' The parameterless constructor passes Nothing, which leaves the variable without a
            ' format until ChangeFormat is called.
            MyBase.New(Nothing)
            Me.m_Format = format
            Me.m_ConfigurationProperties = New GenericNetworkObjectCollection(Of ConfigurationProperty)(Me, "Configuration Properties")
            SubObjects.Add(m_ConfigurationProperties)

        End Sub

#Region " NetworkVariable "

        ''' <summary>
        ''' Returns an empty byte array.
        ''' </summary>
        ''' <returns>An empty byte array.</returns>
        Protected Overrides Function GetRawValueFromServer() As Byte()
            Return New Byte() {}
        End Function

        ''' <summary>
        ''' Empty, because the type lives only in m_Format.
        ''' </summary>
        Public Overrides Sub RefreshTypeFromServer()
        End Sub

        Public Overrides Overloads Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
            ' Assigning the current format again does not call ResetRootField, so the present root
            ' field and its value stay in place.
            If Me.Format <> newFormat Then
                Me.m_Format = newFormat
                Me.ResetRootField()
            End If
        End Sub

        Public Overrides Overloads Sub ChangeType(ByVal newType As TypeFormatInfo, ByVal writeSIData As Boolean)
            ' ChangeType behaves exactly like ChangeFormat here.
            Me.ChangeFormat(newType)
        End Sub

        Public Overrides Overloads Sub Save(ByVal force As Boolean)
            If MyBase.RootFieldCreated Then
                Dim rootNode As Drf.TreeNodeBase = MyBase.RootFieldNode
                ' Change detection uses the holder's HasChanged, whereas
                ' UnboundConfigurationPropertyElement.Save checks IsValueChanged.
                If force OrElse rootNode.RawValueHolder.HasChanged Then
                    rootNode.RawValueHolder.Save()
                End If
            End If

            'Save the configuration properties
            For Each c As ConfigurationProperty In Me.ConfigurationProperties
                ' Configuration properties are saved even when the variable's own root field was
                ' never created.
                c.Save()
            Next
        End Sub

        Public Overrides Function GetHubList(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
            ' These members throw instead of returning empty lists, so callers must not request
            ' links or monitoring on this variable.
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

        Public Overrides Overloads Sub ResetFormat()
            Me.ChangeFormat(Nothing)
        End Sub

        ''' <summary>
        ''' The name always ends up as the argument. With force False, a name equal to the current
        ''' one is simply not assigned again; for example, Rename("x", False) when Name is "x" does
        ''' nothing.
        ''' </summary>
        Public Overrides Overloads Sub Rename(ByVal name As String, ByVal force As Boolean)
            If force Then
                Me.Name = name
            Else
                If name <> Me.Name Then
                    Me.Name = name
                End If
            End If
        End Sub

#End Region


#End Region

    End Class
End Namespace
