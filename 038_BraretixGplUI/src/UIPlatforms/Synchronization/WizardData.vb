' Shared state that the wizard's pages write and read back: the chosen direction, the selected
' devices, per-device results, a parameter collection and the factory for synchronization
' managers. Most properties just store what they are given with no checks. The creator and
' multiple-device getters derive their values instead of returning a stored field.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data
Namespace UIPlatforms.Synchronization
    Public Class WizardData
        Private m_SynchronizationDirection As SynchronizationDirection
        ''' <summary>
        ''' Nothing until assigned; the setter keeps the caller's list reference, so later changes
        ''' to that list show through here.
        ''' </summary>
        Private m_SelectedDevices As List(Of IDevice)
        Private m_DeviceResults As List(Of DeviceSynchronizationResult)
        ''' <summary>
        ''' Created with the object and exposed without a setter, so callers fill this one instance
        ''' in place for the object's whole life.
        ''' </summary>
        Private m_SynchronizationParameters As New SynchronizationParameterCollection()
        Private m_SynchronizationManagerCreator As ISynchronizationManagerCreator
        Public Property SynchronizationManagerCreator() As ISynchronizationManagerCreator
            Get
                ' When no creator has been set, each read returns a fresh default creator without
                ' caching it, so two reads give two instances and the field stays Nothing.
                If IsNothing(m_SynchronizationManagerCreator) Then
                    Return New Braretix.Gpl.Model.Synchronization.DefaultSynchronizationManagerCreator()
                Else
                    Return m_SynchronizationManagerCreator
                End If
            End Get
            Set(ByVal value As ISynchronizationManagerCreator)
                m_SynchronizationManagerCreator = value
            End Set
        End Property

        Public Property SynchronizationDirection() As SynchronizationDirection
            Get
                Return m_SynchronizationDirection
            End Get
            Set(ByVal Value As SynchronizationDirection)
                m_SynchronizationDirection = Value
            End Set
        End Property

        Public Property SelectedDevices() As List(Of IDevice)
            Get
                Return m_SelectedDevices
            End Get
            Set(ByVal Value As List(Of IDevice))
                m_SelectedDevices = Value
            End Set
        End Property

        Public ReadOnly Property SendToMultipleDevices() As Boolean
            Get
                ' True for any non-empty list, even one device: a single-item list gives True,
                ' while Nothing or an empty list gives False.
                Return m_SelectedDevices IsNot Nothing AndAlso m_SelectedDevices.Count > 0
            End Get
        End Property

        Public Property DeviceResults() As List(Of DeviceSynchronizationResult)
            Get
                Return m_DeviceResults
            End Get
            Set(ByVal Value As List(Of DeviceSynchronizationResult))
                m_DeviceResults = Value
            End Set
        End Property
        Public ReadOnly Property SynchronizationParameters() As SynchronizationParameterCollection
            Get
                Return m_SynchronizationParameters
            End Get

        End Property
    End Class
End Namespace
