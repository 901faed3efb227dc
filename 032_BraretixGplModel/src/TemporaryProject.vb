''' <summary>
''' A Project subclass adding nothing beyond calling the base constructor.
''' </summary>
Public Class TemporaryProject
    Inherits Project

    Public Sub New()
        MyBase.New()

    End Sub

End Class
