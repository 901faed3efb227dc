Namespace Lon.Lns.Plugin

    ''' <summary>
    ''' Marks a property of a plug-in that is written as a value of its LNS registry key, under
    ''' RegistryPropertyName.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class SupportedRegistryKeyAttribute
        Inherits Attribute

        Public ReadOnly Property RegistryPropertyName As String

        Public Sub New(registryPropertyName As String)
            Me.RegistryPropertyName = registryPropertyName
        End Sub

    End Class

End Namespace
