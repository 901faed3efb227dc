' Keeps a single list of Binding objects that callers fill and read directly through the Bindings
' property.
Namespace Configuration.IP2
    Public Class BindingResolutionCache
        Private ReadOnly _Bindings As New List(Of Binding)

        Public ReadOnly Property Bindings As List(Of Binding)
            Get
                Return _Bindings
            End Get
        End Property
    End Class
End Namespace
