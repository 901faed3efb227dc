Option Strict On
Option Explicit On

Namespace Configuration
    ''' <summary>
    ''' Stores a collection of controller specific data store entries.
    ''' </summary>
    ''' <typeparam name="T">The type of controller specifc data store entry.</typeparam>
    Public Class ControllerSpecificDataStoreEntryCollection(Of T As IControllerSpecificDataStoreEntry)
        Inherits System.Collections.Generic.List(Of T)

        ''' <summary>
        ''' A plain List. Nothing and duplicate entries are accepted.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace
