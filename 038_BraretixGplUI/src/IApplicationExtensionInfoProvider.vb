''' <summary>
''' Implemented by an application extension to report the views it uses.
''' </summary>
Public Interface IApplicationExtensionInfoProvider
    ''' <summary>
    ''' Méthode permettant de communiquer la liste des vues associées à l'extension applicative
    ''' </summary>
    ''' <returns>La liste des vues utilisées par l'extension applicative</returns>
    ''' <remarks>Cette méthode est automatiquement appelée lors de l'intégration d'une extension applicative</remarks>
    Function GetApplicationExtensionInfos() As List(Of ApplicationExtensionInfo)
End Interface
