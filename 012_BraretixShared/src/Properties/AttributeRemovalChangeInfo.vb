Namespace Properties

    ''' <summary>
    ''' Attribute removal change info 
    ''' </summary>
    Public Class AttributeRemovalChangeInfo
        Inherits AttributeChangeInfo

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal attribute As Attribute)
            ' Adds nothing to the base; the type itself marks the change as a removal.
            MyBase.New(attribute)
        End Sub

    End Class

End Namespace
