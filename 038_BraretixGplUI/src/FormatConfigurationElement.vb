' Maps a configuration element with three required string attributes, formatText, formatType and
' formatData, onto typed properties, and uses its format text as the element key.
Imports System.Configuration
Imports Braretix.Shared.Configuration

Public Class FormatConfigurationElement
    Inherits CustomConfigurationElement

    ''' <summary>
    ''' These shared descriptors are the keys the indexer reads and writes, so their names must
    ''' match the attribute names given in the ConfigurationProperty attributes below.
    ''' </summary>
    Private Shared _FormatText As New ConfigurationProperty("formatText", GetType(String))
    Private Shared _FormatType As New ConfigurationProperty("formatType", GetType(String))
    Private Shared _FormatData As New ConfigurationProperty("formatData", GetType(String))

#Region " Properties "

    <ConfigurationProperty("formatText", IsRequired:=True)> _
    Public Property FormatText() As String
        Get
            Return CStr(Me(_FormatText))
        End Get
        Set(ByVal value As String)
            Me(_FormatText) = value
        End Set
    End Property
    <ConfigurationProperty("formatType", IsRequired:=True)> _
    Public Property FormatType() As String
        Get
            Return CStr(Me(_FormatType))
        End Get
        Set(ByVal value As String)
            Me(_FormatType) = value
        End Set
    End Property
    <ConfigurationProperty("formatData", IsRequired:=True)> _
    Public Property FormatData() As String
        Get
            Return CStr(Me(_FormatData))
        End Get
        Set(ByVal value As String)
            Me(_FormatData) = value
        End Set
    End Property

    ''' <summary>
    ''' The key is the format text itself, so changing FormatText also changes how the element is
    ''' identified.
    ''' </summary>
    Public Overrides ReadOnly Property ElementKey() As String
        Get
            Return FormatText
        End Get
    End Property


#End Region

End Class
