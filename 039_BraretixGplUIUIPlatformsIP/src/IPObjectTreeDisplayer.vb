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

    ''' <summary>
    ''' Lets the resource tree manager (and through it the platform extensions) prepare for the
    ''' validation of the tree.
    ''' </summary>
    Protected Overrides Sub BeginValidateNodes()
        MyBase.BeginValidateNodes()
        TryCast(TreeManager, IPResourceConfigurationManager)?.OnTreeValidationBegin()
    End Sub

End Class
