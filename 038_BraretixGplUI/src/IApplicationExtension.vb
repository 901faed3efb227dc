''' <summary>
''' An extension hook the application can register and later unregister.
''' </summary>
Public Interface IApplicationExtension
    Sub Register()
    Sub Unregister()
End Interface
