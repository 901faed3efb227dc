Option Explicit On
Option Strict On

Namespace Lon.Drf

    ''' <summary>
    ''' Note this class represent the a profile LonMarkObject.
    ''' It is not equilvalent to the LonMarkobject of the xif file.
    ''' </summary>
    Public MustInherit Class ProfileLonMarkObject
        Inherits LonMarkObject

        Private m_File As ProfileFile
        Private m_Index As Integer

        Protected MustOverride Sub LoadFpt()
        Public MustOverride ReadOnly Property PrincipalNetworkVariableIndex() As Integer
        Public MustOverride ReadOnly Property LanguageNameIndex As Integer
        Public MustOverride ReadOnly Property LanguageNameScope As Integer
        Public MustOverride ReadOnly Property LanguageCommentScope As Integer
        Public MustOverride ReadOnly Property LanguageCommentIndex As Integer
        Public MustOverride ReadOnly Property InheritFlag As Boolean

        Public ReadOnly Property File() As ProfileFile
            Get
                Return m_File
            End Get
        End Property

        Public Overrides ReadOnly Property Index() As Integer
            Get
                Return m_Index
            End Get
        End Property

        ''' <summary>
        ''' The base receives no owner. Index and File are assigned before LoadFpt so the override
        ''' can read them.
        ''' </summary>
        Public Sub New(ByVal index As Integer, ByVal source As ProfileFile)
            MyBase.New(Nothing)
            m_Index = index
            m_File = source
            LoadFpt()
        End Sub

        Public Overrides ReadOnly Property DatabaseFiles() As GenericNetworkObjectCollection(Of DatabaseFile)
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Overrides Function AddDatabaseFile(ByVal key As String) As DatabaseFile
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub RemoveDatabaseFile(ByVal extensionKey As String)
            Throw New NotSupportedException()
        End Sub

        Protected Overrides Function GetStatus() As LonMarkObjectStatus
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub SendRequest(ByVal request As ObjectRequest)
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Manufacturer type indexes run from 20000 to 25000 inclusive. For example, 20000 and
        ''' 25000 return True, and 19999 and 25001 return False.
        ''' </summary>
        Public Shared Function IsManufacturerTypeIndex(ByVal typeIndex As Integer) As Boolean
            Select Case typeIndex
                Case 20000 To 25000
                    Return True
            End Select
            Return False
        End Function

    End Class
End Namespace
