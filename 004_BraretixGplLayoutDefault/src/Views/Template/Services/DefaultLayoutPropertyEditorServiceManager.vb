' Hands out registered property editor services through IServiceProvider. GetService scans in
' registration order and returns the first service whose runtime type is assignable to the
' requested type, so when two services match, the earlier registration wins. It returns Nothing
' when nothing matches or nothing has been registered yet. The list is created on the first
' RegisterService call.
Imports Braretix.Network.Win

Namespace Views.Template.Services
    Public Class DefaultLayoutPropertyEditorServiceManager
        Implements IPropertyEditorServiceManager
        Implements IServiceProvider

        Private m_ServiceList As List(Of IPropertyEditorService)

        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            If m_ServiceList IsNot Nothing Then
                For Each service In m_ServiceList
                    Dim t As Type = service.GetType()
                    If serviceType.IsAssignableFrom(t) Then
                        Return service
                    End If
                Next
            End If

            Return Nothing
        End Function

        Public Sub RegisterService(service As IPropertyEditorService) Implements IPropertyEditorServiceManager.RegisterService
            If m_ServiceList Is Nothing Then
                m_ServiceList = New List(Of IPropertyEditorService)()
            End If

            m_ServiceList.Add(service)
        End Sub
    End Class
End Namespace
