' Abstract configuration element whose subclasses supply their own collection key.
Namespace Configuration


  Public MustInherit Class CustomConfigurationElement
    Inherits System.Configuration.ConfigurationElement

    Public MustOverride ReadOnly Property ElementKey As String

  End Class


End Namespace
