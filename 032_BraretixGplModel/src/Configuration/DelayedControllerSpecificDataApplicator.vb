' Applies controller-specific data to a project once its device platform is known. The instance
' listens to the project's DevicePlatformChanged event. On the first change to a non-null platform
' it calls the platform's ApplyControllerSpecificDataToProject when the platform supports that
' interface, and then disposes itself, so it acts at most once.
Option Strict On
Option Explicit On

Namespace Configuration
    ''' <summary>
    ''' Describes a controller specific data applicator that will wait for device platform to be defined.
    ''' </summary>
    Public Class DelayedControllerSpecificDataApplicator
        Implements IDisposable

#Region "properties"

        ''' <summary>
        ''' Declared WithEvents, so clearing it in Dispose also detaches the handler.
        ''' </summary>
        Private WithEvents m_Project As Project

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return m_IsDisposed
            End Get
        End Property
#End Region

        Public Sub New(project As Project)
            m_Project = project
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' A second call does nothing.
            If [IsDisposed] = False Then
                m_Project = Nothing
                m_IsDisposed = True
            End If
        End Sub

        Private Sub OnDevicePlatformChanged(sender As Object, e As EventArgs) Handles m_Project.DevicePlatformChanged
            ' A change to a null platform is ignored and the instance keeps listening.
            If [IsDisposed]() = False AndAlso m_Project.DevicePlatform IsNot Nothing Then
                Dim controllerDataStorageSupported As ISupportsProjectControllerSpecificData = TryCast(m_Project.DevicePlatform, ISupportsProjectControllerSpecificData)
                If controllerDataStorageSupported IsNot Nothing Then

                    controllerDataStorageSupported.ApplyControllerSpecificDataToProject(m_Project)
                End If

                ' Disposes even when the platform lacks ISupportsProjectControllerSpecificData, so
                ' later platform changes are not handled.
                Dispose()
            End If
        End Sub

#Region "members"

        Private m_IsDisposed As Boolean
#End Region

    End Class

End Namespace
