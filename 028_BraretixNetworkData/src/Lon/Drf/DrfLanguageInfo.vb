Option Explicit On
Option Strict On

Namespace Lon.Drf

    ''' <summary>
    ''' Identifies the language Infofrmation
    ''' </summary>
    ''' <remarks></remarks>
    Public Class DrfLanguageInfo

#Region "Fields"

        Private m_Key As String
        Private m_Description As String
        Private m_DrfLocal As Integer
        Private m_MicrosoftLocal As Integer
        Private m_FileExtension As String

#End Region

#Region "Properties"

        Public ReadOnly Property Key() As String
            Get
                Return m_Key
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return m_Description
            End Get
        End Property

        Public ReadOnly Property DrfLocal() As Integer
            Get
                Return m_DrfLocal
            End Get
        End Property

        Public ReadOnly Property MicrosoftLocal() As Integer
            Get
                Return m_MicrosoftLocal
            End Get
        End Property

        Public ReadOnly Property FileExtension() As String
            Get
                Return m_FileExtension
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' All values are fixed at construction; there are no setters.
        ''' </summary>
        Public Sub New(ByVal key As String, ByVal description As String, ByVal drfLocal As Integer, ByVal microsoftLocal As Integer, ByVal fileExtension As String)
            m_Key = key
            m_Description = description
            m_DrfLocal = drfLocal
            m_MicrosoftLocal = microsoftLocal
            ' The extension is stored upper-case, so compare against it in upper case or ignoring
            ' case. A Nothing extension throws here.
            m_FileExtension = fileExtension.ToUpper()
        End Sub

#End Region

    End Class

End Namespace
