' These partial class pieces hold the state of the three kinds of LDRF profile member: the LonMark
' object, and the network variables and configuration properties it owns through its two
' collections. Names and comments in other languages are kept as a scope and index pair, not as
' text. Types are kept as an index, with a file scope for the members.
Namespace Lon.Drf

    ' The values the LoadFpt of each LDRF profile member reads from the resource file and its
    ' properties hand back.

    Partial Public Class LdrfProfileLonMarkObject
        ''' <summary>
        ''' The index of the profile in its file, the same key the profile file uses when it adds
        ''' the object to LonMarkObjects.
        ''' </summary>
        Private m_TypeIndex As Integer
        Private m_Name As String
        Private m_LanguageNameScope As Integer
        Private m_LanguageNameIndex As Integer
        Private m_LanguageCommentScope As Integer
        Private m_LanguageCommentIndex As Integer
        ''' <summary>
        ''' The index of the network variable that is principal among the object's members.
        ''' </summary>
        Private m_PrincipalNetworkVariableIndex As Integer
        Private m_InheritFlag As Boolean
        Private m_NetworkVariables As GenericNetworkObjectCollection(Of NetworkVariable)
        Private m_ConfigurationProperties As GenericNetworkObjectCollection(Of ConfigurationProperty)
    End Class

    Partial Public Class LdrfProfileNetworkVariable
        Private m_Name As String
        Private m_Mandatory As Boolean
        Private m_MemberNumber As Integer
        Private m_LanguageNameScope As Integer
        Private m_LanguageNameIndex As Integer
        Private m_LanguageCommentScope As Integer
        Private m_LanguageCommentIndex As Integer
        ''' <summary>
        ''' The scope and index pair picks out the member's type among the catalog's type files by
        ''' scope.
        ''' </summary>
        Private m_TypeScope As FileScope
        Private m_TypeIndex As Integer
        ''' <summary>
        ''' The limits stay as the text read from the file.
        ''' </summary>
        Private m_MinimumValue As String
        Private m_MaximumValue As String
        Private m_Direction As NetworkVariableDirection
        Private m_Polled As Boolean
        Private m_ServiceType As Integer

        ''' <summary>A network variable of a profile aggregates no configuration properties.</summary>
        Public Overrides ReadOnly Property ConfigurationProperties As GenericNetworkObjectCollection(Of ConfigurationProperty)
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Partial Public Class LdrfProfileConfigurationProperty
        ''' <summary>
        ''' The member number of the LonMark object, kept apart from the property's own
        ''' m_MemberNumber.
        ''' </summary>
        Private m_LonMarkMemberNumber As Integer
        Private m_Name As String
        Private m_Mandatory As Boolean
        Private m_MemberNumber As Integer
        Private m_LanguageNameScope As Integer
        Private m_LanguageNameIndex As Integer
        Private m_LanguageCommentScope As Integer
        Private m_LanguageCommentIndex As Integer
        Private m_TypeScope As FileScope
        Private m_TypeIndex As Integer
        Private m_Flags As ConfigurationPropertyFlags
        Private m_MinimumValue As String
        Private m_MaximumValue As String
    End Class

End Namespace
