' Holds one network variable of an LDRF profile LonMark object. LoadFpt reads the variable's FPT
' record through the file's DrfResourceManager, using the owner's FPT index and this variable's
' 1-based position. It takes the member number from the FileManager and splits the single flags
' integer into direction, polled state and service type. The getters return the fields that
' LoadFpt filled.
Namespace Lon.Drf
    ''' <summary>
    ''' Defines a Load DRF profile file Network Variable.
    ''' </summary>
    Public Class LdrfProfileNetworkVariable
        Inherits ProfileNetworkVariable

#Region "Properties"

#Region "From ProfileLonMarkObject"
        ''' <summary>
        ''' Gets the file this LonMark Object belongs to.
        ''' </summary>
        ''' <value>The file.</value>
        Friend ReadOnly Property File As LdrfProfileFile
            Get
                ' Source is cast, so this throws InvalidCastException when the variable's source
                ' is not an LdrfProfileFile.
                Return CType(Source, LdrfProfileFile)
            End Get
        End Property

        Public Overrides ReadOnly Property Mandatory As Boolean
            Get
                Return m_Mandatory
            End Get
        End Property

        Public Overrides ReadOnly Property MemberNumber As Integer
            Get
                Return m_MemberNumber
            End Get
        End Property

        Public Overrides ReadOnly Property TypeScope As FileScope
            Get
                Return m_TypeScope
            End Get
        End Property

        Public Overrides ReadOnly Property LanguageNameIndex As Integer
            Get
                Return m_LanguageNameIndex
            End Get
        End Property
        Public Overrides ReadOnly Property LanguageNameScope As Integer
            Get
                Return m_LanguageNameScope
            End Get
        End Property
        Public Overrides ReadOnly Property LanguageCommentScope As Integer
            Get
                Return m_LanguageCommentScope
            End Get
        End Property
        Public Overrides ReadOnly Property LanguageCommentIndex As Integer
            Get
                Return m_LanguageCommentIndex
            End Get
        End Property
        ''' <summary>
        ''' Comes from bit &amp;H40 of the record's flags.
        ''' </summary>
        Public Overrides ReadOnly Property Polled As Boolean
            Get
                Return m_Polled
            End Get
        End Property

        ''' <summary>
        ''' LoadFpt assigns this through the property rather than the field and keeps only the low
        ''' six flag bits, so the value read from the file is 0 to 63.
        ''' </summary>
        Public Overrides Property ServiceType As Integer
            Get
                Return m_ServiceType
            End Get
            Set(value As Integer)
                m_ServiceType = value
            End Set
        End Property

#End Region


        ''' <summary>
        ''' Input when bit &amp;H80 of the record's flags is set, Output otherwise.
        ''' </summary>
        Public Overrides ReadOnly Property Direction As NetworkVariableDirection
            Get
                Return m_Direction
            End Get
        End Property

        Public Overrides Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property


        Public Overrides ReadOnly Property TypeIndex As Integer
            Get
                Return m_TypeIndex
            End Get
        End Property


#End Region

        Friend Sub New(owner As LdrfProfileLonMarkObject, index As Integer)
            ' Only stores the owner and position; nothing is read from the file until LoadFpt
            ' runs.
            MyBase.New(owner, index)
        End Sub

        ''' <summary>
        ''' Example: flags &amp;HC5 give Input because &amp;H80 is set, Polled true because &amp;H40
        ''' is set, and service type &amp;HC5 And &amp;H3F = 5. Flags 0 give Output, not polled, and
        ''' service type 0.
        ''' </summary>
        Protected Overrides Sub LoadFpt()

            ' Define needed objects.
            Dim fpFlags As Integer ' FLAGS KEYWORD

            ' Read object's FPT.
            File.DrfResourceManager.GetFPTNV(File.Handle, Fpt.Index, Index,
                m_Name,
                m_Mandatory,
                m_LanguageNameScope,
                m_LanguageNameIndex,
                m_LanguageCommentScope,
                m_LanguageCommentIndex,
                m_TypeScope,
                m_TypeIndex,
                fpFlags,
                m_MinimumValue,
                m_MaximumValue)

            ' Update the member number property.
            File.FileManager.GetFPTNVMemberNumber(File.Handle, Fpt.Index, Index, m_MemberNumber)

            ' Set the flags, we need to invert the INPUT/OUTPUT flag.
            m_Direction = CType(IIf((fpFlags And &H80) > 0, NetworkVariableDirection.Input, NetworkVariableDirection.Output), NetworkVariableDirection)

            ' Set polled.
            m_Polled = (fpFlags And &H40) > 0

            ' Set service type.
            ServiceType = (fpFlags And &H3F)

        End Sub
    End Class
End Namespace
