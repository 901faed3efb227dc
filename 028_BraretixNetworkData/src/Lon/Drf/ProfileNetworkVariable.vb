Option Explicit On
Option Strict On
Imports Braretix.Shared.Runtime

Namespace Lon.Drf
    ''' <summary>
    ''' A network variable taken from a profile template. It only describes the variable, so
    ''' monitoring, binding and server operations throw.
    ''' </summary>
    Public MustInherit Class ProfileNetworkVariable
        Inherits NetworkVariable

        Private m_Index As Integer
        Private m_Format As TypeFormatInfo
        Private m_Length As Integer
        Private m_IsChangeableType As Boolean = False
        ''' <summary>
        ''' The low six bits (&amp;H3F) hold the service type, &amp;H40 the polled flag and &amp;H80
        ''' the direction. The acknowledged (&amp;H20), repeated (&amp;H10) and unacknowledged
        ''' (&amp;H8) bits all fall inside the service-type mask.
        ''' </summary>
        Protected Const ServiceTypeBits As Byte = &H3F
        Protected Const PolledBit As Byte = &H40
        Protected Const DirectionBit As Byte = &H80
        Protected Const ServiceTypeAcknowledgedBit As Byte = &H20
        Protected Const ServiceTypeUnacknowledgedBit As Byte = &H8
        Protected Const ServiceTypeRepeatedBit As Byte = &H10

#Region "Abstract definitions"

        Protected MustOverride Sub LoadFpt()

        Public MustOverride ReadOnly Property Mandatory() As Boolean
        Public MustOverride ReadOnly Property MemberNumber() As Integer
        Public MustOverride ReadOnly Property TypeScope() As FileScope
        Public MustOverride ReadOnly Property LanguageNameIndex As Integer
        Public MustOverride ReadOnly Property LanguageNameScope As Integer
        Public MustOverride ReadOnly Property LanguageCommentScope As Integer
        Public MustOverride ReadOnly Property LanguageCommentIndex As Integer
        Public MustOverride ReadOnly Property Polled() As Boolean
        Public MustOverride Property ServiceType() As Integer
#End Region

        Public ReadOnly Property Fpt() As ProfileLonMarkObject
            Get
                Return DirectCast(Owner, ProfileLonMarkObject)
            End Get
        End Property

        Public ReadOnly Property Source() As ProfileFile
            Get
                Return Fpt.File
            End Get
        End Property

        Public Overrides ReadOnly Property Index() As Integer
            Get
                Return m_Index
            End Get
        End Property

        Public Overrides ReadOnly Property Type() As TypeFormatInfo
            Get
                Return m_Format
            End Get
        End Property

        Public Overrides ReadOnly Property Format() As TypeFormatInfo
            Get
                Return m_Format
            End Get
        End Property

        Public Overrides ReadOnly Property IsChangeableType() As Boolean
            Get
                Return m_IsChangeableType
            End Get
        End Property

        Public Overrides ReadOnly Property Length() As Integer
            Get
                Return m_Length
            End Get
        End Property

        Public Overrides ReadOnly Property MaxLength() As Integer
            Get
                Return m_Length
            End Get
        End Property

        Public Sub New(ByVal owner As ProfileLonMarkObject, ByVal index As Integer)
            MyBase.New(owner)
            m_Index = index
            ' LoadFpt must run before SetDrfInfo, because SetDrfInfo reads TypeIndex and
            ' TypeScope.
            LoadFpt()
            SetDrfInfo()
        End Sub

        Public Overrides ReadOnly Property IsNci() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property ConfigurationPropertyName() As String
            Get
                Return String.Empty
            End Get
        End Property

        Public Overrides ReadOnly Property Selector() As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
            Throw New NotImplementedException()
        End Sub

        Public Overrides Sub ChangeType(ByVal newType As TypeFormatInfo, ByVal writeSIData As Boolean)
            Throw New NotImplementedException()
        End Sub

        Public Overrides Function GetHubList(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
            Throw New NotSupportedException()
        End Function

        Protected Overrides Function GetRawValueFromServer() As Byte()
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetTargetList(ByVal allowDuplicateSubnetNodeId As Boolean) As NetworkVariableLinkCollection
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub RefreshTypeFromServer()
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub ResetFormat()
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            Throw New NotImplementedException()
        End Sub

        Public Overrides Sub StartMonitoring()
            Throw New NotImplementedException()
        End Sub

        Public Overrides Sub StopMonitoring()
            Throw New NotImplementedException()
        End Sub


        Private Sub SetDrfInfo()
            ' Any failure in the lookup is logged in the background, so the constructor does not
            ' fail here. The variable keeps whatever Format and Length were already set, and
            ' IsChangeableType stays False.
            Try
                ' Only a type index of exactly zero marks a changeable type. Format then stays
                ' Nothing, and Length and MaxLength stay zero. A negative index still goes on to a
                ' type lookup.
                If TypeIndex = 0 Then
                    m_IsChangeableType = True
                    Return
                End If
                ' Standard types are resolved without a program ID. Other scopes use the program
                ' ID of the owning file.
                Dim programId As ProgramIdInfo = CType(IIf(TypeScope = FileScope.Standard, ProgramIdInfo.Empty, Source.ProgramId), ProgramIdInfo)
                m_Format = New TypeFormatInfo(TypeIndex, TypeScope, programId, TypeTreeSource.NetworkVariable)
                If m_Format IsNot Nothing Then
                    m_Length = m_Format.TypeRootNode.NodeInfo.Size
                End If
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
            End Try
        End Sub



        ''' <summary>
        ''' With force the name is always assigned. Otherwise only a different name is assigned, so
        ''' the Name setter is not called with an unchanged value.
        ''' </summary>
        Public Overrides Sub Rename(ByVal name As String, ByVal force As Boolean)
            If force Then
                Me.Name = name
            Else
                If name <> Me.Name Then
                    Me.Name = name
                End If
            End If
        End Sub

        ''' <summary>
        ''' ServiceType is compared as a whole value, not masked. Only exactly &amp;H10 gives
        ''' Repeated and only exactly &amp;H8 gives Unacknowledged. Any other value yields
        ''' Acknowledged, such as &amp;H20, or &amp;H50 with the polled bit set.
        ''' </summary>
        Public Function GetDecodedServiceType() As Lon.Xif.VariableServiceType
            'Decode the value accordingly with the type specification
            Select Case ServiceType
                Case ProfileNetworkVariable.ServiceTypeRepeatedBit
                    Return Xif.VariableServiceType.Repeated
                Case ProfileNetworkVariable.ServiceTypeUnacknowledgedBit
                    Return Xif.VariableServiceType.Unacknowledged
                Case Else
                    Return Xif.VariableServiceType.Acknowledged
            End Select
        End Function

    End Class
End Namespace
