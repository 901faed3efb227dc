Namespace Configuration.ShortStack

    Partial Public Class ShortStackGenericExtensionResource
        ''' <summary>
        ''' Node of the document that holds the generic extension resources.
        ''' </summary>
        Public Const ExtensionTypeNodePath As String = "GenericExtension"
    End Class

End Namespace
