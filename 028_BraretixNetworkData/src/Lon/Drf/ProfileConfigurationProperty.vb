Imports Braretix.Shared.Runtime

Namespace Lon.Drf
    ''' <summary>
    ''' A configuration property taken from a profile template. Its format and length come from its
    ''' type definition. Element access and format changes are not supported here.
    ''' </summary>
    Public MustInherit Class ProfileConfigurationProperty
        Inherits ConfigurationProperty

        Private m_Index As Integer
        Private m_Format As TypeFormatInfo
        Private m_Length As Integer
        Private m_FormatName As String

#Region "Abstract definitions"

        Protected MustOverride Sub LoadFpt()

        Public MustOverride ReadOnly Property Mandatory() As Boolean
        Public MustOverride ReadOnly Property MemberNumber() As Integer
        Public MustOverride ReadOnly Property LanguageNameIndex() As Integer
        Public MustOverride ReadOnly Property LanguageNameScope() As Integer
        Public MustOverride ReadOnly Property LanguageCommentScope() As Integer
        Public MustOverride ReadOnly Property LanguageCommentIndex() As Integer
        Public MustOverride ReadOnly Property LonMarkMemberNumber() As Integer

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

        Public ReadOnly Property Index() As Integer
            Get
                Return m_Index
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

        Public Overrides ReadOnly Property Format() As TypeFormatInfo
            Get
                Return m_Format
            End Get
        End Property

        Public ReadOnly Property FormatName() As String
            Get
                Return m_FormatName
            End Get
        End Property

        Public Sub New(ByVal owner As ProfileLonMarkObject, ByVal index As Integer)
            MyBase.New(owner)
            m_Index = index
            ' LoadFpt must run before SetDrfInfo, because SetDrfInfo reads TypeIndex and
            ' TypeScope. The override is called during base construction, so it runs before any
            ' field initializers of a derived class.
            LoadFpt()
            SetDrfInfo()
        End Sub

        Public Overrides ReadOnly Property Elements() As System.Collections.Generic.List(Of ConfigurationPropertyElement)
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Overrides Sub ChangeFormat(ByVal newFormat As TypeFormatInfo, ByVal permanent As Boolean)
            Throw New NotImplementedException()
        End Sub

        Public Overrides Sub ResetFormat()
            Throw New NotImplementedException()
        End Sub

        Protected Sub SetDrfInfo()
            Try
                ' A type index of zero or below leaves Format and FormatName Nothing, and Length
                ' and MaxLength zero.
                If TypeIndex <= 0 Then
                    Return
                End If
                ' Standard types are resolved without a program ID. Any other scope uses the
                ' program ID of the file that owns this template.
                Dim programId As ProgramIdInfo = CType(IIf(TypeScope = FileScope.Standard, ProgramIdInfo.Empty, Source.ProgramId), ProgramIdInfo)
                m_Format = New TypeFormatInfo(TypeIndex, TypeScope, programId, TypeTreeSource.ConfigurationProperty)
                If m_Format IsNot Nothing Then
                    ' Length and MaxLength both report the fixed size of the type's root node.
                    m_Length = m_Format.TypeRootNode.NodeInfo.Size
                    m_FormatName = m_Format.FormatName
                    'Update the RawValue of the Format since it 
                    ' maybe be already set (at creation)
                    If RawValue IsNot Nothing AndAlso RawValue.Length > 0 Then
                        m_Format.TypeRootNode.InternalSetRawValue(RawValue, True, False)
                    End If
                End If
            Catch ex As Exception
                ' Errors are only logged in the background, so the constructor does not fail here.
                ' The property keeps whatever was set before the error.
                Dim msg As String = "ConfigProperty (TypeIndex:={0} in the fpt Source := {1}) 's drf properties cannot be set by the input value '{2}'. The error was:"
                Dim newEx As New Exception(String.Format(msg, CStr(TypeIndex), Source.Name, CStr(Value)), ex)
                ErrorManager.LogErrorBackgroundOnly(newEx)
            End Try
        End Sub


        Public Overrides Function ToString() As String
            Dim msg As String = "Name:{0}-NvMemberNumber:{1}-TypeIndex:{2}-TypeScope:{3}"
            Return String.Format(msg, Name, CStr(LonMarkMemberNumber), TypeIndex.ToString(), TypeScope.ToString())
        End Function

    End Class
End Namespace
