' Defines the configuration section that stores the user's last connection parameters, as one
' element per connection handler. Each element is keyed by its handler name and holds key/value
' settings.
Imports System.Configuration

''' <summary>
''' The user's last server connection settings, one element for each connection handler.
''' </summary>
Public Class ServerConnectionSettingsSection
    Inherits ConfigurationSection

    Public Const SectionName As String = "serverConnectionSettings"

    <ConfigurationProperty("handlers", IsDefaultCollection:=False)>
    Public ReadOnly Property HandlerSettings As HandlerParametersConfigurationCollection
        Get
            Return CType(Me("handlers"), HandlerParametersConfigurationCollection)
        End Get
    End Property

End Class

''' <summary>
''' The named settings of one connection handler.
''' </summary>
Public Class HandlerParametersConfigurationElement
    Inherits ConfigurationElement

    ''' <summary>
    ''' This lets an element be created without a name, for example when it is read from
    ''' configuration.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(name As String)
        Me.Name = name
    End Sub

    ''' <summary>
    ''' IsRequired makes a nameless element invalid, and IsKey makes the name identify the element
    ''' within its collection.
    ''' </summary>
    <ConfigurationProperty("name", IsRequired:=True, IsKey:=True)>
    Public Property Name As String
        Get
            Return CStr(Me("name"))
        End Get
        Set(value As String)
            Me("name") = value
        End Set
    End Property

    <ConfigurationProperty("settings", IsDefaultCollection:=False)>
    Public ReadOnly Property Settings As KeyValueConfigurationCollection
        Get
            ' Each parameter is stored and looked up by its key.
            Return CType(Me("settings"), KeyValueConfigurationCollection)
        End Get
    End Property

End Class
