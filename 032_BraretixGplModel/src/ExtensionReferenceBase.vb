' Base for extension references. It keeps the assembly path given at construction, exposes its
' file name as Name, and holds the compressed bytes in Data.
Imports System.IO

#Region " ExtensionReferenceBase "

Public MustInherit Class ExtensionReferenceBase
    Private _InvalidExtensionNameChars As Char() = New Char() {"."c, ","c, "|"c}
    Private Const ReplacementChar As Char = "_"c


    Public ReadOnly Property Name As String
        Get
            Return Path.GetFileName(m_AssemblyLocation)
        End Get
    End Property

    Private m_AssemblyLocation As String
    Public ReadOnly Property AssemblyLocation As String
        Get
            Return m_AssemblyLocation
        End Get
    End Property

    Private m_Data As Byte()
    ''' <summary>
    ''' ExtensionReference fills this from the file on disk, MissingExtensionReference from supplied
    ''' bytes.
    ''' </summary>
    Public Overridable Property Data As Byte()
        Get
            Return Me.m_Data
        End Get
        Set(value As Byte())
            Me.m_Data = value
        End Set
    End Property

    Public Sub New(ByVal assemblyLocation As String)
        Me.m_AssemblyLocation = assemblyLocation
    End Sub


    ''' <summary>
    ''' Replaces each '.', ',' and '|' in the file name, so "My.Ext.dll" becomes "My_Ext_dll".
    ''' </summary>
    Public Function GetValidExtensionName() As String
        Dim validName As String = Path.GetFileName(m_AssemblyLocation)
        For Each invalidChar As Char In _InvalidExtensionNameChars
            validName = validName.Replace(invalidChar, ReplacementChar)
        Next
        Return validName
    End Function

End Class
#End Region
