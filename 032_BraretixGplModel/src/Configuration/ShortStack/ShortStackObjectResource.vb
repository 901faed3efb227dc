' Abstract ShortStackResource subclass with no members of its own; its two constructors only pass
' the index or the serialization data to the base class.
Imports System.Runtime.Serialization

Namespace Configuration.ShortStack

    <Serializable> _
    Public MustInherit Class ShortStackObjectResource
        Inherits ShortStackResource

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub


        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class
End Namespace
