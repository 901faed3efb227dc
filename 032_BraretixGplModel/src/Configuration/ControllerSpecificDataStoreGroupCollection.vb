Option Strict On
Option Explicit On


Namespace Configuration
    ''' <summary>
    ''' Store a collection of <see cref="IControllerSpecificDataStoreGroup"/>.
    ''' </summary>
    Public Class ControllerSpecificDataStoreGroupCollection
        Inherits System.Collections.Generic.List(Of IControllerSpecificDataStoreGroup)

        ''' <summary>
        ''' A plain List. Groups with the same Name can coexist.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace
