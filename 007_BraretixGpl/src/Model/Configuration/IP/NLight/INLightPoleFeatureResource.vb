' Extends the feature resource contract with a pole number, held as an integer in a generic
' property wrapper.
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.NLight
    Public Interface INLightPoleFeatureResource
        Inherits INLightFeatureResource

        ReadOnly Property PoleNumberProperty() As GenericProperty(Of Integer)
    End Interface
End Namespace
