''' <summary>
''' Points at a custom image of the compiled module by its index. It is written inside the
''' element of the property holding it, as an Index child (flattened to an attribute such as
''' ImageIndex where the property is marked as an attribute); -1 means none.
''' </summary>
Public Class SmartSenseLayoutImageReference
    Inherits SmartSenseLayoutValueReference

    Public Sub New()
    End Sub

    Public Sub New(index As Integer)
        MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Protected constructor used while deserializing this instance or inherited instance.
    ''' </summary>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
