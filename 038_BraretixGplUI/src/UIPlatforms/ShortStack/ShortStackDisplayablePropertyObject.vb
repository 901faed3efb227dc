' Shows a resource property view model as a tree node whose icon comes from its container view
' model.
Imports Braretix.Gpl.Model.Configuration
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack

    Public Class ShortStackDisplayablePropertyObject
        Inherits Braretix.Network.Win.ObjectTree.PropertyContainerDisplayableObject

        Public Sub New(parent As Braretix.Network.Win.ObjectTree.IDisplayableObject, prop As ResourcePropertyViewModel)
            MyBase.New(parent, prop)
        End Sub


        Protected Overrides Function InternalGetImage() As Image
            ' The container must be a ComponentViewModel, otherwise CType throws an
            ' InvalidCastException.
            Return CType(MyBase.Container, ComponentViewModel).GetImage()
        End Function

    End Class
End Namespace
