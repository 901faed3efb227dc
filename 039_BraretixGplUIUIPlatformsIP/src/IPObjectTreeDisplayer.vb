Imports Braretix.Gpl.UI
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree

''' <summary>
''' This object defines the Ip's object tree displayer object.
''' </summary>
Public Class IPObjectTreeDisplayer
    Inherits CommonObjectTreeDisplayer

End Class
