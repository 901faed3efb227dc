' Holds the service objects shared by every writer chained under one root writer. When the root
' writer's write ends, ObjectWriter calls UnregisterAllServices, which also disposes the services.
Imports Braretix.Shared.Collections

Namespace ObjectWrite
    Public Class ObjectWriterTree
        Inherits Tree(Of ObjectWriter)

        Private m_Services As New List(Of Object)
        Public ReadOnly Property Services As IEnumerable(Of Object)
            Get
                Return m_Services
            End Get
        End Property
        Public Sub RegisterService(service As Object)
            m_Services.Add(service)
        End Sub
        Public Function UnregisterService(service As Object) As Boolean
            Dim result As Boolean = m_Services.Remove(service)

            ' Dispose runs only when Remove actually found the service, so unregistering an
            ' unknown or already removed service disposes nothing.
            If result AndAlso TypeOf service Is IDisposable Then
                DirectCast(service, IDisposable).Dispose()
            End If

            Return result
        End Function
        Public Sub UnregisterAllServices()
            ' The loop iterates over a copy because UnregisterService removes from the list during
            ' the loop; the reversed order releases the most recently registered service first.
            For Each srv In m_Services.ToArray.Reverse
                UnregisterService(srv)
            Next
        End Sub
        Public Function HasService(Of T)() As Boolean
            Return m_Services.OfType(Of T).Any
        End Function
        Public Function GetService(Of T)() As T
            ' Returns the first registered service assignable to T, or the default of T when none
            ' matches.
            Return m_Services.OfType(Of T).FirstOrDefault
        End Function
    End Class
End Namespace
