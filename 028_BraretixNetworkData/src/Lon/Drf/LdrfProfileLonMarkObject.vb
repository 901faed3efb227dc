' Holds one LonMark object read from an LDRF profile file. LoadFpt fills the backing fields from
' the object's FPT record through the file's DrfResourceManager, then creates one network-variable
' child and one configuration-property child for each counted member, and finally reads the
' inherit flag through the FileManager. The getters only return those fields, so their values are
' whatever LoadFpt last read. Each child's own LoadFpt reads its record using this object's FPT
' index and the child's position.
Namespace Lon.Drf
    ''' <summary>
    ''' Defines a Load DRF profile file LonMark Object.
    ''' </summary>
    Public Class LdrfProfileLonMarkObject
        Inherits ProfileLonMarkObject

#Region "Properties"

#Region "From ProfileLonMarkObject"

        '''<summary>
        ''' Gets the file this LonMark Object belongs to.
        ''' </summary>
        ''' <value>The file.</value>
        Friend ReadOnly Property File As LdrfProfileFile
            Get
                ' The constructor accepts any ProfileFile, so this cast throws
                ' InvalidCastException if the object was built with a file of another type.
                Return CType(MyBase.File, LdrfProfileFile)
            End Get
        End Property

        Public Overrides ReadOnly Property PrincipalNetworkVariableIndex As Integer
            Get
                Return m_PrincipalNetworkVariableIndex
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
        Public Overrides ReadOnly Property InheritFlag As Boolean
            Get
                ' Set only by the GetFPTInherit call at the end of LoadFpt, not by the FPT record
                ' read.
                Return m_InheritFlag
            End Get
        End Property

#End Region

        Public Overrides ReadOnly Property ConfigurationProperties As GenericNetworkObjectCollection(Of ConfigurationProperty)
            Get
                ' Created on first access, so the Add calls in LoadFpt need no earlier setup;
                ' later reads return the same instance.
                If m_ConfigurationProperties Is Nothing Then
                    m_ConfigurationProperties = New GenericNetworkObjectCollection(Of ConfigurationProperty)
                End If

                Return m_ConfigurationProperties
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

        Public Overrides ReadOnly Property NetworkVariables As GenericNetworkObjectCollection(Of NetworkVariable)
            Get
                ' Same lazy creation as the configuration properties; LoadFpt adds to this
                ' instance rather than replacing it, so running LoadFpt again appends further
                ' children.
                If m_NetworkVariables Is Nothing Then
                    m_NetworkVariables = New GenericNetworkObjectCollection(Of NetworkVariable)
                End If

                Return m_NetworkVariables
            End Get
        End Property

        ''' <summary>
        ''' Gets the network definition type index.
        ''' </summary>
        ''' <value>The index of this object into the type (&lt;Types&gt;) section if the associated XIF file.</value>
        Public Overrides ReadOnly Property TypeIndex As Integer
            Get
                Return m_TypeIndex
            End Get
        End Property


#End Region

        Friend Sub New(index As Integer, ByVal [file] As ProfileFile)
            MyBase.New(index, [file])

        End Sub

        Protected Overrides Sub LoadFpt()

            ' Define needed objects.
            Dim numberOfVariableConfigurationProperties As Integer = 0
            Dim numberOfFixedConfigurationProperties As Integer = 0
            Dim numberOfVariableNetworkVariables As Integer = 0
            Dim numberOfFixedNetworkVariables As Integer = 0

            ' Read FPT object.
            File.DrfResourceManager.GetFPT(File.Handle,
                Index,
                m_TypeIndex,
                m_Name,
                m_LanguageNameScope,
                m_LanguageNameIndex,
                m_LanguageCommentScope,
                m_LanguageCommentIndex,
                numberOfVariableNetworkVariables,
                numberOfFixedNetworkVariables,
                numberOfVariableConfigurationProperties,
                numberOfFixedConfigurationProperties,
                m_PrincipalNetworkVariableIndex)

            ' Load the NVs.
            For i As Integer = 1 To numberOfVariableNetworkVariables + numberOfFixedNetworkVariables
                ' Child positions are 1-based and cover the variable plus fixed counts: 2 variable
                ' and 3 fixed network variables give children 1 through 5, and with both counts at
                ' 0 the loop adds nothing.
                NetworkVariables.Add(New LdrfProfileNetworkVariable(Me, i))
            Next i

            ' Load the CPs.
            For i As Integer = 1 To numberOfVariableConfigurationProperties + numberOfFixedConfigurationProperties
                ' Configuration properties use the same numbering; the inherit flag is read only
                ' after both child lists are built.
                ConfigurationProperties.Add(New LdrfProfileConfigurationProperty(Me, i))
            Next i

            ' Get the inherit flag.
            File.FileManager.GetFPTInherit(File.Handle,
                Index,
                m_InheritFlag)


        End Sub
    End Class
End Namespace
