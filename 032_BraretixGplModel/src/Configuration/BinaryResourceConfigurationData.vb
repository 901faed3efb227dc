' Carries a resource's configuration as a raw byte array, the form BinaryConfigurableResource
' produces and consumes, together with an opaque Context object.
Namespace Configuration
    Public Class BinaryResourceConfigurationData
        Implements IBinaryResourceConfigurationData

        Public Property Context As Object Implements IBinaryResourceConfigurationData.Context

        Public Property BinaryData As Byte() Implements IBinaryResourceConfigurationData.BinaryData


        Sub New()

        End Sub

        Sub New(binaryData As Byte())
            Me.BinaryData = binaryData
        End Sub

        Public ReadOnly Property IsEmpty As Boolean Implements IBinaryResourceConfigurationData.IsEmpty
            Get
                ' Empty when there is no array or it has no bytes.
                Return Me.BinaryData Is Nothing OrElse Me.BinaryData.Length = 0
            End Get
        End Property
    End Class
End Namespace
