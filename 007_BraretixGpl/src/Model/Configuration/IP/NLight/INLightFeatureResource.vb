' Extends the shared resource contract with the feature the resource represents.
Namespace Model.Configuration.IP.NLight
    Public Interface INLightFeatureResource 
        Inherits INLightResource
        ReadOnly Property Feature As NLightFeature
    End Interface
End Namespace
