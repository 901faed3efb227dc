Imports Braretix.Shared.Properties

Namespace Configuration.Common.ViewModel
    Partial Class ComponentViewModel

        ''' <summary>
        ''' For callers (the BACnet view models) that list the attributes one by one.
        ''' </summary>
        Protected Sub AddViewModelPropertyWithReference(referenceProp As ObjectProperty, viewModelProp As ObjectProperty, att As Attribute, ParamArray moreAtts() As Attribute)
            AddViewModelPropertyWithReference(referenceProp, viewModelProp, New Attribute() {att}.Concat(moreAtts).ToArray())
        End Sub

    End Class
End Namespace
