' Lets an owner look up one of its object resources by name, or enumerate all of them.
Namespace Model.Configuration.IP.NLight
    Public Interface INLightObjectResourceOwner
        Function GetObject(name As String) As NLightBacnetObjectResource
        Function GetObjects() As IEnumerable(Of NLightBacnetObjectResource)
    End Interface
End Namespace
