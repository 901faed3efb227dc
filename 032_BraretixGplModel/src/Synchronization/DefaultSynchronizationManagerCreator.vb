Imports Braretix.Gpl.Model.Configuration

Namespace Synchronization

    ''' <summary>
    ''' This class permit to create a <see cref="SynchronizationManager"/> from a specific platform
    ''' </summary>
    Public Class DefaultSynchronizationManagerCreator
        Implements ISynchronizationManagerCreator

#Region "Public Functions"

        ''' <summary>
        ''' Create a <see cref="SynchronizationManager"/> from a specific platform
        ''' </summary>
        ''' <param name="platform">The specific platform to use for creating the <see cref="SynchronizationManager"/></param>
        ''' <returns>The <see cref="SynchronizationManager"/> created.</returns>
        Public Function CreateSynchronizationManager(ByVal platform As Braretix.Gpl.Model.Platforms.Platform) As SynchronizationManager Implements ISynchronizationManagerCreator.CreateSynchronizationManager
            ' The choice of manager is left to the platform. A Nothing platform raises
            ' NullReferenceException.
            Return platform.CreateSynchronizationManager
        End Function

#End Region

    End Class

End Namespace
