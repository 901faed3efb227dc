Imports Braretix.Gpl.Model.Platforms.NeuronChip
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon


Namespace Configuration.NeuronChip
    ''' <summary>
    ''' Drives learn mode through the free-prog object of a NeuronChipPlatform, polling its status
    ''' once a second and reading learned module IDs from controller file 4.
    ''' </summary>
    Public Class NeuronChipWirelessInputManager
        Public Const ComInputsFileIndex As Integer = 4

        Private m_Platform As Platforms.Platform
        Private m_Learning As Boolean
        Private m_CheckTimer As Timers.Timer
        ''' <summary>
        ''' IDs learned in the current session; cleared on every start and every continue.
        ''' </summary>
        Private m_LearnedModuleIds As New List(Of String)

        Private m_FreeProgObject As Lon.ILonMarkObject

        Public ReadOnly Property Platform() As Platforms.Platform
            Get
                Return m_Platform
            End Get
        End Property

        ''' <summary>
        ''' Returns the list of module IDs that were learned this session.
        ''' Note that the module IDs are represented as hex string with a length of 8 characters.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property LearnedModuleIds() As List(Of String)
            Get
                Return m_LearnedModuleIds
            End Get
        End Property

        Public Sub New(ByVal platform As Platforms.Platform)
            m_Platform = platform
        End Sub

#Region " Learn mode "

        ''' <summary>
        ''' Starts the learn mode.
        ''' A modules is learned after power cycling them while in learn mode.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub StartLearnMode()
            ' Calling again while learning re-enters learn mode on the device and restarts the
            ' existing timer, so no second timer or handler is created.
            If m_Learning Then
                ContinueLearnMode()
            Else
                ' Throws InvalidCastException when the platform is not a NeuronChipPlatform; a
                ' missing object leaves the state untouched.
                m_FreeProgObject = CType(Me.Platform(), NeuronChipPlatform).GetFreeProgObject()
                If m_FreeProgObject Is Nothing Then
                    Throw New NotSupportedException(My.Resources.Model_Strings.NeuronChipWirelessInputManager_StartLearnMode_DeviceNotSupported)
                Else
                    m_LearnedModuleIds.Clear()
                    m_FreeProgObject.SendRequest(Drf.ObjectRequest.EnterLearnMode)
                    m_FreeProgObject.RefreshStatus()
                    ' One-shot 1 s timer restarted by the handler, so polls never overlap;
                    ' SynchronizingObject makes Elapsed run through the platform's synchronizing
                    ' object.
                    m_CheckTimer = New Timers.Timer(1000)
                    m_CheckTimer.SynchronizingObject = Me.Platform.SynchronizingObject
                    m_CheckTimer.AutoReset = False
                    AddHandler m_CheckTimer.Elapsed, AddressOf OnCheckTimerElapsed
                    m_CheckTimer.Start()

                    ' Set last, so an exception above leaves the manager not learning.
                    m_Learning = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Stops the learn mode.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub StopLearnMode()
            ' Has no effect when learn mode is not active.
            If m_Learning Then
                m_Learning = False
                m_CheckTimer.Stop()
                m_CheckTimer.Dispose()
                RemoveHandler m_CheckTimer.Elapsed, AddressOf OnCheckTimerElapsed
                CType(Me.Platform(), NeuronChipPlatform).GetFreeProgObject.SendRequest(Drf.ObjectRequest.Normal)

                'We could cache the modules found, but experiments show that
                'reading the modules, even if they remain is acceptable,
                'so there is no need to cache them.
            End If
        End Sub

        ''' <summary>
        ''' Continues the learnmode after not having received any module.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ContinueLearnMode()
            'Empty the learned module ids list. Experiments show that
            'the modules remain in the list, even after power cycling them.
            'To make things easier, we keep it the same as the real thing:
            'When a module is learned, the module remains in the devices list
            'until power cycled.
            'This enables us not to reload the existing modules from the file
            'when we start a new learn mode session using the Platform.StartWirelessModuleLearnMode.
            m_LearnedModuleIds.Clear()

            m_FreeProgObject.SendRequest(Drf.ObjectRequest.EnterLearnMode)
            m_CheckTimer.Start()
        End Sub

        ''' <summary>
        ''' Called while the learn mode is active to check if a device has been learned.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub OnCheckTimerElapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs)
            m_CheckTimer.Stop()
            m_FreeProgObject.RefreshStatus()

            ' When programming mode ends the timer is not restarted, so polling stops until
            ' StartLearnMode is called again; m_Learning stays True, so that call goes through
            ' ContinueLearnMode.
            If Not m_FreeProgObject.Status.ProgrammingMode Then
                'The device has sent the "End of registration" status to the platform, meaning that
                'one or various modules were learned. Re-read the modules. The
                'status changes immediately to programming mode when a
                'module is learned. We therefore try to see if new modules have been
                'learned before we exit the learn modes as every time, it would read
                'the modules.

                Dim learnedModules As List(Of String) = ReadLearnedModules()

                'Add the modules that were just discovered to the list.
                'Only add the ones that weren't there before (they could remain, 
                'as experiments reveal that learned modules remains in the module
                'list after learning, even after power cycling).
                For Each [module] As String In learnedModules
                    ' Modules stay in the device list across sessions, so IDs already listed are
                    ' skipped.
                    If Not m_LearnedModuleIds.Contains([module]) Then
                        m_LearnedModuleIds.Add([module])
                    End If
                Next

                ' Raised even when no new ID was added.
                OnLearnedModulesUpdated(EventArgs.Empty)
            ElseIf m_Learning Then
                'We verify if the device has been learned.
                'Continue the learn mode
                m_CheckTimer.Start()
            End If
        End Sub

        ''' <summary>
        ''' Each 4 bytes of file 4 become one 8-character uppercase hex ID, e.g. 0A 1B 02 FF gives
        ''' "0A1B02FF"; all-zero slots are skipped.
        ''' </summary>
        Private Function ReadLearnedModules() As List(Of String)
            Dim learnedModules As New List(Of String)()

            Dim fileTransfer As New FileTransfer()
            fileTransfer.FileIndex = ComInputsFileIndex
            fileTransfer.ReadBufferLength = 4
            CType(Me.Platform.Device, LonDevice).ReadFtpFile(fileTransfer)
            Dim currentId As String
            Dim currentByte As Integer 'Represents the index of the current byte read in the file. Following are 4 bytes forming a module ID

            ' DataLength 12 gives i = 0 to 2, three IDs; DataLength 0 gives an upper bound of -1
            ' and an empty list.
            For i As Integer = 0 To CInt(fileTransfer.DataLength / 4 - 1)
                currentId = String.Empty

                For j As Integer = 0 To 3 'Module id is 4 bytes length
                    ' PadLeft keeps each byte at two digits (0x0A gives "0A", not "A"), so IDs are
                    ' always 8 characters.
                    currentId &= Convert.ToString(fileTransfer.Data(currentByte), 16).ToUpper.PadLeft(2, "0"c)
                    currentByte += 1
                Next
                If currentId <> "00000000" Then 'Filter out empty ids
                    learnedModules.Add(currentId)
                End If
            Next

            Return learnedModules
        End Function

        ''' <summary>
        ''' Raised from the timer callback, so handlers run wherever the platform's
        ''' SynchronizingObject dispatches Elapsed.
        ''' </summary>
        Protected Sub OnLearnedModulesUpdated(ByVal e As EventArgs)
            RaiseEvent LearnedModulesUpdated(Me, e)
        End Sub

        Public Event LearnedModulesUpdated(ByVal sender As Object, ByVal e As EventArgs)
#End Region
    End Class
End Namespace
