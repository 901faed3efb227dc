' Wraps entries of a profile file read through LCADRF32Lib as a LonMark object and its network
' variables. LdrfProfileLonMarkObject.LoadFpt reads the object's record and then creates one child
' wrapper for each counted entry, passing itself as owner and a 1-based index. Each
' LdrfProfileNetworkVariable.LoadFpt then reads its own record through the owning file's handle.
' It also splits a packed flags value into direction, poll flag and service type. Most properties
' just return the m_ fields that these load methods fill.
Imports LCADRF32Lib

Namespace Lon.Drf

    Public Class LdrfProfileNetworkVariable
        Inherits ProfileNetworkVariable

        ''' <summary>
        ''' Casts Source to the DRF file type; CType throws InvalidCastException if the source is
        ''' any other kind of object.
        ''' </summary>
        Friend ReadOnly Property File() As LdrfProfileFile
            Get
                Return CType(Me.Source, LdrfProfileFile)
            End Get
        End Property

        Public Overrides ReadOnly Property Mandatory() As Boolean
            Get
                Return m_Mandatory
            End Get
        End Property

        Public Overrides ReadOnly Property MemberNumber() As Integer
            Get
                Return m_MemberNumber
            End Get
        End Property

        Public Overrides ReadOnly Property TypeScope() As FileScope
            Get
                Return m_TypeScope
            End Get
        End Property

        Public Overrides ReadOnly Property LanguageNameIndex() As Integer
            Get
                Return m_LanguageNameIndex
            End Get
        End Property

        Public Overrides ReadOnly Property LanguageNameScope As Integer
            Get
                Return m_LanguageNameScope
            End Get
        End Property

        Public Overrides ReadOnly Property LanguageCommentScope() As Integer
            Get
                Return m_LanguageCommentScope
            End Get
        End Property

        Public Overrides ReadOnly Property LanguageCommentIndex() As Integer
            Get
                Return m_LanguageCommentIndex
            End Get
        End Property

        Public Overrides ReadOnly Property Polled() As Boolean
            Get
                Return m_Polled
            End Get
        End Property

        ''' <summary>
        ''' Unlike most fields here this one is writable, and LoadFpt sets it through this setter
        ''' with the low six bits of the flags value.
        ''' </summary>
        Public Overrides Property ServiceType() As Integer
            Get
                Return m_ServiceType
            End Get
            Set(ByVal value As Integer)
                m_ServiceType = value
            End Set
        End Property

        Public Overrides ReadOnly Property ConfigurationProperties() As GenericNetworkObjectCollection(Of IConfigurationProperty)
            Get
                '' Network variable cannot aggregate configuration properties.
                Throw New NotImplementedException()
            End Get
        End Property

        Public Overrides ReadOnly Property Direction() As Braretix.Network.Data.Lon.Base.NetworkVariableDirection
            Get
                Return m_Direction
            End Get
        End Property

        Public Overrides Property Name As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property TypeIndex As Integer
            Get
                Return m_TypeIndex
            End Get
        End Property

        ''' <summary>
        ''' Index is this variable's 1-based position, as assigned by
        ''' LdrfProfileLonMarkObject.LoadFpt when it builds the list.
        ''' </summary>
        Friend Sub New(ByVal owner As LdrfProfileLonMarkObject, ByVal index As Integer)
            MyBase.New(owner, index)
        End Sub

        ''' <summary>
        ''' The record is addressed by Fpt.Index together with this variable's Index. The member
        ''' number comes from a separate file manager call. The packed flags arrive in dt and are
        ''' split only after both reads.
        ''' </summary>
        Protected Overrides Sub LoadFpt()
            Dim dt As Integer
            File.DrfResourceManager.GetFPTNV(File.Handle, Fpt.Index, Index, m_Name, m_Mandatory, m_LanguageNameScope, m_LanguageNameIndex, m_LanguageCommentScope, m_LanguageCommentIndex, m_TypeScope, m_TypeIndex, dt, m_MinimumValue, m_MaximumValue)
            File.FileManager.GetFPTNVMemberNumber(File.Handle, Fpt.Index, Index, m_MemberNumber)

            'NVDirection As Integer {&H0 = Output, &H1 = Input, &H2 = Status};
            'bit 6 = poll flag, bit 7 = input flag
            m_Direction = CType(IIf((dt And &H80) > 0, Network.Data.Lon.Base.NetworkVariableDirection.Input, Network.Data.Lon.Base.NetworkVariableDirection.Output), Network.Data.Lon.Base.NetworkVariableDirection)
            m_Polled = (dt And &H40) > 0
            Me.ServiceType = dt And &H3F
        End Sub

    End Class
    ''' <summary>
    ''' LonMark object read from a DRF profile file; its child collections are filled by LoadFpt,
    ''' and the children read their own data through this object's File.
    ''' </summary>
    Public Class LdrfProfileLonMarkObject
        Inherits ProfileLonMarkObject


        ''' <summary>
        ''' Same cast as the network variable's File, but taken from MyBase.File, so it fails the
        ''' same way for a non-DRF file.
        ''' </summary>
        Friend ReadOnly Property File() As LdrfProfileFile
            Get
                Return CType(MyBase.File, LdrfProfileFile)
            End Get
        End Property

        Public Overrides ReadOnly Property PrincipalNetworkVariableIndex() As Integer
            Get
                Return m_PrincipalNetworkVariableIndex
            End Get
        End Property

        Public Overrides ReadOnly Property LanguageNameIndex() As Integer
            Get
                Return m_LanguageNameIndex
            End Get
        End Property

        Public Overrides ReadOnly Property LanguageNameScope() As Integer
            Get
                Return m_LanguageNameScope
            End Get
        End Property

        Public Overrides ReadOnly Property LanguageCommentScope() As Integer
            Get
                Return m_LanguageCommentScope
            End Get
        End Property

        Public Overrides ReadOnly Property LanguageCommentIndex() As Integer
            Get
                Return m_LanguageCommentIndex
            End Get
        End Property

        Public Overrides ReadOnly Property InheritFlag() As Boolean
            Get
                Return m_InheritFlag
            End Get
        End Property

        ''' <summary>
        ''' Created on first access so that LoadFpt and callers never get Nothing; every later
        ''' access returns the same instance.
        ''' </summary>
        Public Overrides ReadOnly Property ConfigurationProperties() As GenericNetworkObjectCollection(Of IConfigurationProperty)
            Get
                If (m_ConfigurationProperties Is Nothing) Then
                    m_ConfigurationProperties = New GenericNetworkObjectCollection(Of IConfigurationProperty)
                End If
                Return m_ConfigurationProperties
            End Get
        End Property

        Public Overrides Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property NetworkVariables() As GenericNetworkObjectCollection(Of Network.Data.Lon.Base.INetworkVariable)
            Get
                If (m_NetworkVariables Is Nothing) Then
                    m_NetworkVariables = New GenericNetworkObjectCollection(Of Network.Data.Lon.Base.INetworkVariable)
                End If
                Return m_NetworkVariables
            End Get
        End Property

        Public Overrides ReadOnly Property TypeIndex() As Integer
            Get
                Return m_TypeIndex
            End Get
        End Property


        Friend Sub New(ByVal index As Integer, ByVal file As ProfileFile)
            MyBase.New(index, file)
        End Sub

        ''' <summary>
        ''' Reads the record by Index, including four counts and the principal network variable
        ''' index, and then builds the child wrappers. Neither collection is cleared first, so a
        ''' second call appends another full set. Example: configs = 1 and nvins = 3 give network
        ''' variables with indices 1 to 4, and configOutputs = 0 and nvouts = 2 give configuration
        ''' properties 1 and 2.
        ''' </summary>
        Protected Overrides Sub LoadFpt()

            Dim configs As Integer
            Dim configOutputs As Integer
            Dim nvins As Integer
            Dim nvouts As Integer

            File.DrfResourceManager.GetFPT(File.Handle, Index, m_TypeIndex, m_Name, m_LanguageNameScope, m_LanguageNameIndex, m_LanguageCommentScope, m_LanguageCommentIndex, configs, nvins, configOutputs, nvouts, m_PrincipalNetworkVariableIndex)
            For i As Integer = 1 To (configs + nvins)
                NetworkVariables.Add(New LdrfProfileNetworkVariable(Me, i))
            Next i

            For i As Integer = 1 To configOutputs + nvouts
                ConfigurationProperties.Add(New LdrfProfileConfigurationProperty(Me, i))
            Next i

            ' The inherit flag is read last, through the file manager and separately from the
            ' GetFPT record.
            File.FileManager.GetFPTInherit(File.Handle, Index, m_InheritFlag)
        End Sub

    End Class

End Namespace
