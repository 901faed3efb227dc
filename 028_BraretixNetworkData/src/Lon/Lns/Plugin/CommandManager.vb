' Adds and removes a plug-in's commands in an LNS database and keeps the plug-in's keys under the
' local machine plug-ins registry key. Each entry point calls OpenSubsession first, which stores
' the owner and the plug-in in shared fields and clears the cancel flag. It then raises one
' progress event on the plug-in per step and an EndSubsession event at the end. Device plug-ins
' get a register command on the network plus commands on the device templates and LonMark objects
' that match their program IDs, while global plug-ins get their whole command list added to the
' owner. Cancellation arrives through the plug-in's query event and is checked between steps; most
' catch blocks rethrow OperationCanceledException and log other errors.
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data.Lon.Lns.Plugin

Namespace Lon.Lns.Plugin

    Public Class CommandManager

        ''' <summary>
        ''' The relative form is used with RegistryKey methods on LocalMachine, while the full form
        ''' is for Registry.GetValue, which needs the hive name inside the path.
        ''' </summary>
        Private Const LnsRegistryPluginsPath As String = "Software\LonWorks\LCA\Plug-Ins"
        Private Const LnsRegistryPluginsFullPath As String = "HKEY_LOCAL_MACHINE\Software\LonWorks\LCA\Plug-Ins"

        ''' <summary>
        ''' Set by OpenSubsession from the plug-in's owner; chooses which CommandAgent
        ''' GetCommandAgent builds and is cast to LnsNetwork whenever templates are looked up.
        ''' </summary>
        Private m_Owner As RootEntity

        ''' <summary>
        ''' Plug-in of the running subsession, replaced on every OpenSubsession call, so one
        ''' instance serves one subsession at a time; its query event drives m_Cancelled.
        ''' </summary>
        Private WithEvents m_PlugIn As PluginInfo

        ''' <summary>
        ''' Cleared at the start of each subsession and set by the query event handler; loops test
        ''' it between items and leave early when it is True.
        ''' </summary>
        Private m_Cancelled As Boolean = False

        Private Property Owner As RootEntity
            Get
                Return m_Owner
            End Get
            Set(ByVal value As RootEntity)
                m_Owner = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a phrase naming the owner; an Entity is described by its network's name. Returns
        ''' an empty string when there is no owner or no case matches, and the first matching TypeOf
        ''' case wins.
        ''' </summary>
        Private Function GetOwnerInfo() As String
            If Owner Is Nothing Then
                Return String.Empty
            End If

            Dim info As String = String.Empty
            Select Case True
                Case TypeOf Owner Is LnsObjectServer
                    info = "the object server"
                Case TypeOf Owner Is LnsNetwork
                    info = String.Format("the network '{0}'", DirectCast(Owner, LnsNetwork).Name)
                Case TypeOf Owner Is Entity
                    info = String.Format("the network '{0}'", DirectCast(Owner, Entity).Network.Name)
            End Select

            Return info
        End Function

#Region "Private Procedure use by UnregisterPlugin"

        ''' <summary>
        ''' Removes the register command at owner level, then each matching template's device and
        ''' LonMark object commands. Every exception, cancellation included, is logged here rather
        ''' than rethrown. The Finally block raises EndSubsession even when the loop leaves through
        ''' Exit Sub on cancel.
        ''' </summary>
        Friend Sub RemoveDevicePluginCommands(plugin As DevicePluginInfo)
            If plugin Is Nothing Then
                Exit Sub
            End If

            ' Must run before the helpers, because it sets Owner and m_PlugIn, which
            ' RemoveRegisterCommandWithEvents and GetTemplateList read; the count reserves one
            ' step for the register command and one per program ID.
            Dim title As String = Me.OpenSubsession(plugin, plugin.ProgramIds.Count + 1)
            ' A format string that later callers fill with a suffix; formatting it with
            ' String.Empty yields the bare title.
            Dim formatedMsg As String = title & "{0}"

            Try
                RemoveRegisterCommandWithEvents(title, formatedMsg)

                ' GetTemplateList casts Owner to LnsNetwork, so for an object server owner the
                ' cast fails and the error is logged by the catch below.
                For Each template As LnsDeviceTemplate In Me.GetTemplateList(plugin)
                    If m_Cancelled Then
                        Exit Sub
                    End If

                    RemoveApplicationCommandsWithEvents(plugin, template, title, formatedMsg)
                Next

            Catch ex As Exception
                ErrorManager.LogError(ex, String.Format("An error occured while unregistering the plugin '{0}'. The error was: ", plugin.Name))

            Finally
                plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.EndSubsession))
            End Try
        End Sub

        'unregister command 
        Private Sub RemoveRegisterCommandWithEvents(title As String, formatedMsg As String)
            RemoveRegisterCommand(m_PlugIn, formatedMsg)

            m_PlugIn.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.ProcessingMethod))
        End Sub


        Private Sub RemoveApplicationCommandsWithEvents(plugin As DevicePluginInfo, template As LnsDeviceTemplate, title As String, formatedMsg As String)

            ' Formats twice: with formatedMsg "T{0}" and template "A", the first pass gives "T
            ' from the template 'A'{0}" and the second pass below, with String.Empty, gives "T
            ' from the template 'A'".
            Dim specificTitle As String = String.Format(formatedMsg, String.Format(" from the template '{0}'{1}", template.Name, "{0}"))

            RemoveApplicationCommand(plugin, template)

            RemoveObjectsApplicationCommnad(plugin, template)

            plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(specificTitle, String.Empty), ProcessingEvents.ProcessingMethod))
        End Sub

        ''' <summary>
        ''' Program IDs with no template on the network are skipped, so the list may be shorter than
        ''' ProgramIds.
        ''' </summary>
        Private Function GetTemplateList(plugin As DevicePluginInfo) As List(Of LnsDeviceTemplate)
            Dim list As New List(Of LnsDeviceTemplate)
            For Each pid As ProgramIdInfoPlus In plugin.ProgramIds
                Dim template As LnsDeviceTemplate = DirectCast(Owner, LnsNetwork).GetDeviceTemplate(pid, plugin)
                If template IsNot Nothing Then
                    list.Add(template)
                End If
            Next

            Return list
        End Function

        ''' <summary>
        ''' Removes the register command through an owner-level agent and then drops it from
        ''' plugin.Commands even if the removal failed, since non-cancel errors are only logged; msg
        ''' carries a {0} slot for the error text.
        ''' </summary>
        Private Sub RemoveRegisterCommand(plugin As PluginInfo, msg As String)

            Dim info As CommandInfo = plugin.GetRegisterCommand
            ' GetCommandAgent can return Nothing; Using skips Dispose for Nothing and
            ' RemovePluginCommand returns at once for a Nothing agent.
            Using [interface] As CommandAgent = GetCommandAgent(Owner)
                Try
                    RemovePluginCommand(info, [interface])
                Catch ex As OperationCanceledException
                    Throw
                Catch ex As Exception
                    ErrorManager.LogError(ex, String.Format(msg, ": an error occured while removing the system register command. The error was: "))
                End Try
            End Using

            plugin.Commands.Remove(info)

        End Sub

        ''' <summary>
        ''' Only the first device command is removed from the template.
        ''' </summary>
        Private Sub RemoveApplicationCommand(plugin As DevicePluginInfo, template As LnsDeviceTemplate)
            If plugin.Commands.DeviceCommands.Count > 0 Then
                Try
                    Using [interface] As New CommandAgent(template)
                        RemovePluginCommand(plugin.Commands.DeviceCommands(0), [interface])
                    End Using

                Catch ex As OperationCanceledException
                    Throw
                Catch ex As Exception
                    ErrorManager.LogError(ex, String.Format("An error occured while removing the command '{0}' from the template '{1}'. The error was: ", plugin.Commands.DeviceCommands(0).CommandId.ToString, template.Name))
                End Try
            End If
        End Sub

        ''' <summary>
        ''' info is declared outside the loops and reused by the inner For Each, so the catch
        ''' message names the command being processed when the error occurred. One failure ends the
        ''' work for the remaining objects of this template.
        ''' </summary>
        Private Sub RemoveObjectsApplicationCommnad(plugin As DevicePluginInfo, template As LnsDeviceTemplate)
            If plugin.Commands.LonMarkObjectCommands.Count > 0 Then
                Dim info As LonMarkObjectCommandInfo = plugin.Commands.LonMarkObjectCommands(0)
                Try
                    For Each obj As LnsLonMarkObject In template.LonMarkObjects
                        For Each info In plugin.Commands.LonMarkObjectCommands
                            If info.ConditionMatchs(obj) Then
                                Using [interface] As New CommandAgent(obj)
                                    ' The location text is written onto the shared command info
                                    ' and overwritten for each matching object.
                                    info.LocationName = String.Format("on the lonmarkObject '{0}' in the device template '{1}'", obj.Name, template.Name)
                                    RemovePluginCommand(info, [interface])
                                End Using

                            End If
                        Next
                    Next

                Catch ex As OperationCanceledException
                    Throw
                Catch ex As Exception
                    ErrorManager.LogError(ex, String.Format("An error occured while removing the command '{0}' from the lonMark objects in template '{1}'. The error was: ", info.CommandId.ToString, template.Name))
                End Try
            End If
        End Sub

#End Region


#Region "Unregister Plugins"

        Friend Sub RemoveGlobalPluginCommands(plugin As PluginInfo)
            RemovePluginCommands(plugin)
        End Sub

        ''' <summary>
        ''' Treats the first entry of plugin.Commands as the register command and removes only that
        ''' one. With no commands it returns before any Begin or End event. Errors are not caught
        ''' here, but the Finally still raises EndSubsession while the ProcessingMethod step is
        ''' skipped.
        ''' </summary>
        Private Sub RemovePluginCommands(plugin As PluginInfo)
            If plugin Is Nothing Then
                Exit Sub
            End If

            If plugin.Commands.Count = 0 Then
                Exit Sub
            End If

            Dim title As String = OpenSubsession(plugin, plugin.ProgramIds.Count + 1)
            Dim formatedMsg As String = title & "{0}"

            Try
                'Unregister register command 
                Using [interface] As CommandAgent = GetCommandAgent(Owner)
                    RemovePluginCommand(plugin.Commands(0), [interface])
                End Using

                plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.ProcessingMethod))
            Finally
                plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.EndSubsession))
            End Try
        End Sub

#End Region


        ''' <summary>
        ''' Appends _1, _2 and so on until the agent reports the name free: if "Cmd" and "Cmd_1" are
        ''' in use, the result is "Cmd_2".
        ''' </summary>
        Private Function GenerateName(ByVal name As String, owner As CommandAgent) As String
            Dim counter As Integer = 0
            Dim sfx As String = String.Empty
            Do While owner.IsCommandNameInUse(name & sfx)
                counter += 1
                sfx = "_" & counter.ToString
            Loop
            Return name & sfx
        End Function


        ''' <summary>
        ''' Looks up an existing command by ActiveX name, command ID and object class ID. When one
        ''' is found, its LnsComponentApp is passed to info.Update; otherwise the command is added
        ''' under a name unique for that agent. Returns Nothing for Nothing inputs or when the
        ''' agent's add returns Nothing.
        ''' </summary>
        Public Function AddPluginCommand(info As CommandInfo, owner As CommandAgent) As LnsPluginCommandInfo
            If info Is Nothing OrElse owner Is Nothing Then
                Return Nothing
            End If

            Dim cmd As LnsPluginCommandInfo = Nothing

            'look for command in lns database
            cmd = owner.GetPluginCommand(info.PluginActiveXName, info.CommandId, info.LnsObjectClassId)

            If Not cmd Is Nothing Then
                info.Update(cmd.LnsComponentApp)
            Else
                Dim name As String = GenerateName(info.Name, owner)
                ' The unique name is written back into info, so callers and later steps see the
                ' name actually used.
                info.Name = name
                cmd = owner.AddPluginCommand(info)
            End If

            ' The reset runs before the flag is set on this command, so the reset cannot clear the
            ' flag just given.
            If Not cmd Is Nothing AndAlso info.DefaultCommandFlag Then
                owner.ResetPluginCommandDefaultProperty(info.CommandId, info.LnsObjectClassId)
                cmd.DefaultCommandFlag = True
            End If

            Return cmd
        End Function

        ''' <summary>
        ''' Returns quietly for Nothing arguments; any other error is logged and rethrown, so
        ''' callers' own catch blocks still see it.
        ''' </summary>
        Public Sub RemovePluginCommand(info As CommandInfo, owner As CommandAgent)
            If info Is Nothing Then
                Exit Sub
            End If

            If owner Is Nothing Then
                Exit Sub
            End If

            Try
                owner.RemovePluginCommand(info)

            Catch ex As OperationCanceledException
                Throw
            Catch ex As Exception
                ErrorManager.LogError(ex)
                Throw
            End Try

        End Sub

        ''' <summary>
        ''' Keys templates by program ID text, and only the first template seen for a program ID is
        ''' kept. The plug-in's owner must be an LnsNetwork.
        ''' </summary>
        Private Function GetDeviceTemplates(plugin As DevicePluginInfo) As Dictionary(Of String, LnsDeviceTemplate)
            Dim list As New Dictionary(Of String, LnsDeviceTemplate)
            For Each dt As LnsDeviceTemplate In DirectCast(plugin.Owner, LnsNetwork).DeviceTemplates
                Dim programId As String = dt.ProgramId.ToString
                If list.ContainsKey(programId) Then
                Else
                    list.Add(programId, dt)
                End If

            Next

            Return list
        End Function

#Region "Add Device Plugins"


        ''' <summary>
        ''' The progress count is two per program ID plus 3, or plus 4 when the registry is still to
        ''' be written, because RegisterInRegistryWithEvents emits its event only in that case. With
        ''' 2 program IDs this gives 7, or 8.
        ''' </summary>
        Public Sub AddDevicePluginCommands(plugin As DevicePluginInfo)
            If plugin Is Nothing Then
                Exit Sub
            End If

            Dim title As String = OpenSubsession(plugin, (CInt(plugin.ProgramIds.Count * 2)) + IIf(plugin.RegistryUpdated, 3, 4))
            Dim formatedMsg As String = title & "{0}"

            RegisterInRegistryWithEvents(title, formatedMsg)
            AddRegisterCommamndWithEvents(title, formatedMsg)
            Dim templates As Dictionary(Of String, LnsDeviceTemplate) = GetTemplateCollectionWithEvents(title, formatedMsg)
            AddApplicationCommandsWithEvents(title, formatedMsg, templates, m_PlugIn)

            plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.EndSubsession))
        End Sub

        ''' <summary>
        ''' Sets the shared Owner, cancel flag and plug-in before anything else reads them, then
        ''' announces the subsession with its step count.
        ''' </summary>
        Private Function OpenSubsession(plugin As PluginInfo, count As Integer) As String
            Owner = plugin.Owner
            m_Cancelled = False
            m_PlugIn = plugin
            ' Builds "Register the plug-in 'X'" when Registering is True and "Unregister the
            ' plug-in 'X'" otherwise.
            Dim title As String = String.Format("{1}egister the plug-in '{0}'", plugin.Name, IIf(plugin.Registering, "R", "Unr"))

            plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, title, ProcessingEvents.BeginSubsession, count))
            Return title
        End Function

        Private Function GetTemplateCollectionWithEvents(title As String, formatedMsg As String) As Dictionary(Of String, LnsDeviceTemplate)
            Dim list As Dictionary(Of String, LnsDeviceTemplate) = GetDeviceTemplates(m_PlugIn)
            m_PlugIn.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.ProcessingMethod))
            Return list
        End Function

        Private Sub RegisterInRegistryWithEvents(title As String, formatedMsg As String)
            ' Skipped once the plug-in is marked as written, which matches the smaller step count
            ' chosen in AddDevicePluginCommands.
            If Not m_PlugIn.RegistryUpdated Then
                RegisterInRegistry(m_PlugIn, Nothing, title)
                m_PlugIn.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.ProcessingMethod))
            End If
        End Sub

        Private Sub AddRegisterCommamndWithEvents(title As String, formatedMsg As String)
            ' The register command is added at network or object server level and afterwards
            ' removed from the plug-in's command list.
            AddRegisterCommamnd(DirectCast(m_PlugIn, DevicePluginInfo), Nothing, title)
            m_PlugIn.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.ProcessingMethod))
        End Sub

        ''' <summary>
        ''' For each program ID, the template is found or created and its commands are added; the
        ''' loop stops when the cancel flag is set.
        ''' </summary>
        Private Sub AddApplicationCommandsWithEvents(title As String, formatedMsg As String, templates As Dictionary(Of String, LnsDeviceTemplate), plugin As DevicePluginInfo)

            For Each pid As ProgramIdInfoPlus In plugin.ProgramIds
                If m_Cancelled Then
                    Exit Sub
                End If

                ' Leaves a {0} slot at the end, so the helpers can append a status text or
                ' nothing, giving for example "...' on the template 'A'".
                Dim specificTitle As String = String.Format(formatedMsg, String.Format(" on the template '{0}'{1}", pid.DeviceTemplateName, "{0}"))

                Dim template As LnsDeviceTemplate = GetTemplateByProgramIdWithEvents(pid, templates, plugin, title, specificTitle)

                AddApplicationCommandsInTemplateWithWEvents(plugin, template, title, specificTitle)
            Next

        End Sub
#End Region

#Region "Private Procedure use by RegisterPlugin"

        ''' <summary>
        ''' Checks the network's existing templates first and otherwise asks the network to create
        ''' one, unless the external interface file was not found. In that case two failure events
        ''' are raised, covering this step and the add step that a Nothing template skips, so the
        ''' progress total stays reached.
        ''' </summary>
        Private Function GetTemplateByProgramIdWithEvents(pid As ProgramIdInfoPlus, templates As Dictionary(Of String, LnsDeviceTemplate), plugin As DevicePluginInfo, title As String, formatedMsg As String) As LnsDeviceTemplate
            Dim template As LnsDeviceTemplate = GetTemplateWithEvents(pid, templates, title, formatedMsg)

            If template Is Nothing Then
                If Not pid.ExternalInterfaceFileNotFound Then
                    template = DirectCast(Owner, LnsNetwork).GetDeviceTemplate(pid, plugin.AskToUpdateDeviceTemplate, True, plugin)
                    plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.ProcessingMethod))
                Else
                    plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, ": failed to create the template"), ProcessingEvents.ProcessingMethod))
                    plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, ": failed to create the template"), ProcessingEvents.ProcessingMethod))
                End If
            End If

            Return template
        End Function

        ''' <summary>
        ''' Returns Nothing without raising an event when no template has the program ID.
        ''' </summary>
        Private Function GetTemplateWithEvents(pid As ProgramIdInfoPlus, templates As Dictionary(Of String, LnsDeviceTemplate), title As String, formatedMsg As String) As LnsDeviceTemplate
            Dim template As LnsDeviceTemplate = Nothing
            If templates.ContainsKey(pid.ProgramId) Then
                template = templates.Item(pid.ProgramId)
                m_PlugIn.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.ProcessingMethod))
            End If

            Return template
        End Function

        ''' <summary>
        ''' Raises its progress event only when a template exists and the run was not cancelled.
        ''' </summary>
        Private Sub AddApplicationCommandsInTemplateWithWEvents(plugin As DevicePluginInfo, template As LnsDeviceTemplate, title As String, formatedMsg As String)
            If Not template Is Nothing Then
                If m_Cancelled Then
                    Exit Sub
                End If

                AddApplicationCommandsInTemplate(plugin, template, Nothing, title)
                plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.ProcessingMethod))
            End If
        End Sub

        ''' <summary>
        ''' Works in two phases: device commands on the template, then LonMark object commands on
        ''' every object whose condition matches. A failure in the first phase is logged and the
        ''' second phase still runs, but a failure inside a phase ends the rest of that phase.
        ''' </summary>
        Private Sub AddApplicationCommandsInTemplate(plugin As DevicePluginInfo, ByVal template As LnsDeviceTemplate, mission As Mission, title As String)
            If Not template Is Nothing Then
                'add or update operation command
                If m_Cancelled Then
                    Exit Sub
                End If

                Try
                    For Each appCmd As DeviceCommandInfo In plugin.Commands.DeviceCommands
                        If m_Cancelled Then
                            Exit Sub
                        End If

                        ' Each device command gets its own agent bound to the template.
                        Using [interface] As New CommandAgent(template)
                            appCmd.LocationName = String.Format("on the device template '{0}'", template.Name)
                            AddPluginCommand(appCmd, [interface])
                        End Using
                    Next

                Catch ex As OperationCanceledException
                    Throw
                Catch ex As Exception
                    ErrorManager.LogError(ex, String.Format("Adding or updating operation commands on the device template '{0}' failed. The error was: ", template.Name))
                End Try

                'add or update lonMark Object command 
                If plugin.Commands.LonMarkObjectCommands.Count > 0 Then
                    Try
                        For Each obj As LnsLonMarkObject In template.LonMarkObjects
                            ' One agent per LonMark object is shared by all commands checked
                            ' against that object.
                            Using [interface] As New CommandAgent(obj)
                                For Each loincmd As LonMarkObjectCommandInfo In plugin.Commands.LonMarkObjectCommands
                                    If m_Cancelled Then
                                        Exit Sub
                                    End If
                                    If loincmd.ConditionMatchs(obj) Then
                                        loincmd.LocationName = String.Format("on the lonmarkObject '{0}' in the device template '{1}'", obj.Name, template.Name)
                                        AddPluginCommand(loincmd, [interface])
                                    End If
                                Next
                            End Using
                        Next

                    Catch ex As OperationCanceledException
                        Throw
                    Catch ex As Exception
                        ErrorManager.LogError(ex, String.Format("Adding or updating operation commands on the lonMark objects in the device template '{0}' failed. The error was: ", template.Name))

                    End Try
                End If

            End If

        End Sub

        ''' <summary>
        ''' Errors while adding are logged and swallowed, and the command is removed from
        ''' plugin.Commands in either case.
        ''' </summary>
        Private Sub AddRegisterCommamnd(plugin As DevicePluginInfo, mission As Mission, title As String)
            'specific to the devices (command.location='1')
            Dim info As CommandInfo = plugin.GetRegisterCommand
            Using [interface] As CommandAgent = GetCommandAgent(Owner)
                Try
                    AddPluginCommand(info, [interface])
                Catch ex As OperationCanceledException
                    Throw
                Catch ex As Exception
                    ErrorManager.LogError(ex, "Adding or updating the register command failed. The error was: ")
                End Try
            End Using

            plugin.Commands.Remove(info)

        End Sub

        ''' <summary>
        ''' Only a network or an object server gets an agent; any other owner yields Nothing, which
        ''' the Using blocks of the callers accept.
        ''' </summary>
        Private Function GetCommandAgent(owner As RootEntity) As CommandAgent

            If TypeOf owner Is LnsNetwork Then
                Return New CommandAgent(DirectCast(owner, LnsNetwork))
            End If
            If TypeOf owner Is LnsObjectServer Then
                Return New CommandAgent(DirectCast(owner, LnsObjectServer))
            End If

            Return Nothing
        End Function

#End Region

#Region "Global Plugins"

        Friend Sub AddGlobalPluginCommands(plugin As PluginInfo)
            AddPluginCommands(plugin)
        End Sub

        ''' <summary>
        ''' Writes the registry first; a failure there is logged and does not stop command
        ''' registration. It then ensures the register command is in the list and adds every command
        ''' through one owner-level agent, and the count is taken before the register command may be
        ''' appended.
        ''' </summary>
        Private Sub AddPluginCommands(plugin As PluginInfo)
            If plugin Is Nothing Then
                Exit Sub
            End If

            Dim title As String = OpenSubsession(plugin, plugin.Commands.Count + 1)
            Dim formatedMsg As String = title & "{0}"

            RegisterInRegistryWithEvents(plugin, title, formatedMsg)
            ' Unlike the device path, the register command is kept in the list and registered
            ' together with the other commands; Contains stops it from being added twice.
            AddRegisterCommand(plugin)

            'register the commands
            Using [interface] As CommandAgent = GetCommandAgent(Owner)
                For Each info As CommandInfo In plugin.Commands
                    ' For an owner that is neither a network nor an object server the agent is
                    ' Nothing, and AddPluginCommand does nothing.
                    RegisterCommandWithEvents(plugin, title, formatedMsg, info, [interface])
                Next
            End Using

            plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, String.Empty), ProcessingEvents.EndSubsession))
        End Sub

        Private Sub AddRegisterCommand(plugin As PluginInfo)
            Dim cmd As CommandInfo = plugin.GetRegisterCommand()
            If Not plugin.Commands.Contains(cmd) Then
                plugin.Commands.Add(cmd)
            End If
        End Sub

        ''' <summary>
        ''' Always writes the registry, without checking RegistryUpdated, and reports success or
        ''' failure as a progress step.
        ''' </summary>
        Private Sub RegisterInRegistryWithEvents(plugin As PluginInfo, title As String, formatedMsg As String)
            ' register the plugin in the registry
            Try

                RegisterInRegistry(plugin)
                plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, ": updating the registry"), ProcessingEvents.ProcessingMethod))
            Catch ex As OperationCanceledException
                Throw
            Catch ex As Exception
                plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(formatedMsg, ": failed to update the registry"), ProcessingEvents.ProcessingMethod))
                ErrorManager.LogError(ex, title & " in the registry failed. The error was: ")
            End Try
        End Sub

        Private Sub RegisterCommandWithEvents(plugin As PluginInfo, title As String, formatedMsg As String, command As CommandInfo, [interface] As CommandAgent)
            ' Yields for example "Register the plug-in 'X': adding command 'abc'.", where the last
            ' part is the command ID in lower case and the verb is filled in below.
            Dim specificTitle As String = String.Format("{0}: {1} command '{2}'.", title, "{0}", command.CommandId.ToString.ToLower)

            Try
                AddPluginCommand(command, [interface])
                plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(specificTitle, "adding"), ProcessingEvents.ProcessingMethod))
            Catch ex As OperationCanceledException
                Throw
            Catch ex As Exception
                ErrorManager.LogError(ex, String.Format("Adding or updating the operation command '{0}' failed. The error was: ", command.Name))
                plugin.OnProcessingEvent(Me, New ProcessingEventArgs(title, String.Format(specificTitle, "failed to add"), ProcessingEvents.ProcessingMethod))
            End Try
        End Sub

#End Region

#Region "Registry"

        ''' <summary>
        ''' Deletes every plug-ins subkey whose default value matches the ActiveX name, then creates
        ''' a key named after the plug-in. The processing name is "Updating" when any key existed
        ''' and "Adding" otherwise. Errors are logged and rethrown.
        ''' </summary>
        Friend Sub RegisterInRegistry(plugin As PluginInfo)
            Dim list As List(Of String) = GetPluginKeyList(plugin)
            Try

                DeletePluginRegistryReferences(list)
                CreateRegistryKey(plugin, IIf(list.Count > 0, "Updating", "Adding"), plugin.Name)
                plugin.RegistryUpdated = True
            Catch ex As Exception
                ErrorManager.LogError(ex, "An error occured while registering the plug-in in the registry. The error was: ")
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Runs only while the plug-in is not yet marked as written; non-cancel errors are logged
        ''' and swallowed, and the title prefixes the log text.
        ''' </summary>
        Friend Sub RegisterInRegistry(plugin As PluginInfo, mission As Mission, title As String)
            If Not plugin.RegistryUpdated Then
                Try
                    RegisterInRegistry(plugin)
                    plugin.RegistryUpdated = True
                Catch ex As OperationCanceledException
                    Throw
                Catch ex As Exception
                    ErrorManager.LogError(ex, title & " in the registry failed. The error was: ")
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Deletes every subkey that refers to the plug-in's ActiveX name, leaving unrelated keys
        ''' alone.
        ''' </summary>
        Friend Sub UnregisterFromRegistry(plugin As PluginInfo)
            Dim list As List(Of String) = GetPluginKeyList(plugin)
            DeletePluginRegistryReferences(list)
        End Sub

        ''' <summary>
        ''' Returns the names, relative to the plug-ins key, of subkeys whose default value equals
        ''' the plug-in's ActiveX name regardless of case. The list is empty when the plug-in is
        ''' Nothing or the parent key is missing, and the keys are opened read-only.
        ''' </summary>
        Private Function GetPluginKeyList(plugin As PluginInfo) As List(Of String)
            Dim list As New List(Of String)
            If plugin Is Nothing Then
                Return list
            End If

            'get all the subKey of the registry
            Dim parentKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(LnsRegistryPluginsPath, False)
            If parentKey Is Nothing Then
                Return list
            End If

            For Each keyName As String In parentKey.GetSubKeyNames()
                Dim key As Microsoft.Win32.RegistryKey = parentKey.OpenSubKey(keyName, False)
                ' GetValue with an empty name reads the key's default value.
                Dim activeX As String = CType(key.GetValue(String.Empty), String)
                Dim fullName As String = key.Name
                key.Close()
                If Not String.IsNullOrEmpty(activeX) AndAlso plugin.ActiveXName.ToLower.Equals(activeX.ToLower) Then
                    list.Add(keyName)
                End If
            Next

            parentKey.Close()

            Return list
        End Function

        ''' <summary>
        ''' Keeps the first matching key for rewriting and deletes the others, except one whose name
        ''' equals the plug-in name regardless of case. With list ["A","B","X"] and plug-in "x", "A"
        ''' is rewritten, "B" deleted and "X" kept; with an empty list the plug-in name is used.
        ''' </summary>
        Private Sub UpdateRegistryKey(list As List(Of String), plugin As PluginInfo, processingName As String)
            If plugin Is Nothing Then
                Exit Sub
            End If

            If list Is Nothing Then
                Exit Sub
            End If

            If String.IsNullOrEmpty(processingName) Then
                Exit Sub
            End If

            Dim newList As New List(Of String)
            Dim keyToUpdate As String = String.Empty

            If list.Count > 0 Then
                Dim parentKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(LnsRegistryPluginsPath, True)
                If parentKey Is Nothing Then
                    ' The parent key is created when it does not exist yet.
                    parentKey = My.Computer.Registry.LocalMachine.CreateSubKey(LnsRegistryPluginsPath)
                End If

                keyToUpdate = list(0)
                'delete the obsolte
                list.Remove(keyToUpdate)

                For Each obsolte As String In list
                    If Not plugin.Name.ToLower.Equals(obsolte.ToLower) Then
                        parentKey.DeleteSubKey(obsolte)
                        newList.Add(obsolte)
                    End If
                Next

                parentKey.Close()
            Else
                keyToUpdate = plugin.Name
            End If

            CreateRegistryKey(plugin, processingName, keyToUpdate)

        End Sub

        ''' <summary>
        ''' Opens the parent key writable only when there is something to delete and closes it in
        ''' Finally; RegistryKey.DeleteSubKey throws for a subkey that still has child keys.
        ''' </summary>
        Private Sub DeletePluginRegistryReferences(listOfEntries As List(Of String))

            Dim pluginActivexName As String = String.Empty
            If listOfEntries.Count > 0 Then
                Dim parentKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(LnsRegistryPluginsPath, True)
                Try
                    For Each entry As String In listOfEntries
                        parentKey.DeleteSubKey(entry)
                    Next
                Finally
                    parentKey.Close()
                End Try

            End If
        End Sub

        ''' <summary>
        ''' Picks a free key name, creates the key and writes every public instance member marked
        ''' with SupportedRegistryKeyAttribute as a string value named by the attribute. It returns
        ''' without writing when an argument is missing or no name is found. processingName is only
        ''' tested for being empty, and errors close the key, are logged and are rethrown.
        ''' </summary>
        Private Sub CreateRegistryKey(plugIn As PluginInfo, processingName As String, key As String)
            If plugIn Is Nothing Then
                Exit Sub
            End If

            If String.IsNullOrEmpty(key) Then
                Exit Sub
            End If

            If String.IsNullOrEmpty(processingName) Then
                Exit Sub
            End If

            'look for the name of the registry key
            Dim name As String = GetPluginRegiterKeyNameAutomatically(key, plugIn.ActiveXName, plugIn.Name, plugIn)
            If String.IsNullOrEmpty(name) Then
                Exit Sub
            End If

            Try

                Dim regKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.CreateSubKey(IO.Path.Combine(LnsRegistryPluginsPath, name), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                Try
                    'set the key and name properties of the key
                    Dim props As Reflection.MemberInfo() = plugIn.GetType.GetMembers(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.GetProperty)
                    For Each prop As System.Reflection.MemberInfo In props
                        Dim attributes As SupportedRegistryKeyAttribute() = DirectCast(prop.GetCustomAttributes(GetType(Lon.Lns.Plugin.SupportedRegistryKeyAttribute), False), SupportedRegistryKeyAttribute())
                        ' A non-zero Length converts to True, so this means "has at least one
                        ' attribute".
                        If attributes.Length Then
                            Dim value As Object = plugIn.GetType.InvokeMember(prop.Name, Reflection.BindingFlags.GetProperty, Nothing, plugIn, Nothing)
                            Dim ret As String = value.ToString
                            If TypeOf value Is [Enum] Then
                                ' Enum values are stored as their integer text, so a member whose
                                ' underlying value is 2 writes "2" instead of the member name.
                                ret = CInt(value).ToString
                            End If

                            regKey.SetValue(attributes(0).RegistryPropertyName, ret)
                        End If
                    Next
                    regKey.Close()
                Catch ex As OperationCanceledException
                    Throw
                Catch ex As Exception
                    regKey.Close()
                    Throw
                End Try


            Catch ex As OperationCanceledException
                Throw
            Catch ex As Exception
                ErrorManager.LogError(ex)
                Throw

            End Try
        End Sub

        ''' <summary>
        ''' Registry.GetValue returns Nothing for a missing key and defaultValue for a key without a
        ''' default value, so both count as free or already ours. When the key holds a different
        ''' value, the user is asked for a new name through the query event, and the check runs
        ''' again on that name. Cancel, an empty reply or the same name regardless of case give an
        ''' empty string.
        ''' </summary>
        Private Function GetPluginRegiterKeyName(defaultName As String, defaultValue As String, plugInName As String, plugin As PluginInfo) As String

            If String.IsNullOrEmpty(defaultName) Then
                Return String.Empty
            End If

            Try
                Dim value As String = CType(My.Computer.Registry.GetValue(IO.Path.Combine(LnsRegistryPluginsFullPath, defaultName), String.Empty, defaultValue), String)
                If Not [String].IsNullOrEmpty(value) AndAlso Not defaultValue.Equals(value) Then

                    Dim e As New QueryProcessingEventArgs("Adding the register key in the registry", String.Format("The {0} register key '{1}' was used by another application. Please give another name or cancel this operation.", plugInName, defaultName), defaultName)
                    plugin.OnQueryProcessingEvent(Me, e)

                    If Not e.Cancel AndAlso Not String.IsNullOrEmpty(e.NewValue) Then
                        If defaultName.ToLower.Equals(e.NewValue.ToLower) Then

                            Return String.Empty
                        Else
                            Return GetPluginRegiterKeyName(e.NewValue, defaultValue, plugInName, plugin)
                        End If
                    End If

                    Return String.Empty
                End If

                Return defaultName
            Catch ex As OperationCanceledException
                Throw
            Catch ex As Exception
                ErrorManager.LogError(ex)
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Tries the name, then name_1, name_2 and so on until a key is missing or holds this
        ''' ActiveX name. If "Foo" belongs to another value and "Foo_1" does not exist, the result
        ''' is "Foo_1". The comparison here is case-sensitive, unlike the one in GetPluginKeyList.
        ''' </summary>
        Private Function GetPluginRegiterKeyNameAutomatically(defaultName As String, defaultValue As String, plugInName As String, plugin As PluginInfo) As String

            If String.IsNullOrEmpty(defaultName) Then
                Return String.Empty
            End If

            Dim count As Integer = 0
            Dim sfx As String = String.Empty

            Try
                Dim value As String = CType(My.Computer.Registry.GetValue(IO.Path.Combine(LnsRegistryPluginsFullPath, defaultName), String.Empty, defaultValue), String)
                Do While Not [String].IsNullOrEmpty(value) AndAlso Not defaultValue.Equals(value)
                    count += 1
                    sfx = "_" & count.ToString
                    value = CType(My.Computer.Registry.GetValue(IO.Path.Combine(LnsRegistryPluginsFullPath, defaultName & sfx), String.Empty, defaultValue), String)
                Loop

                Return defaultName & sfx

            Catch ex As OperationCanceledException
                Throw
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
        End Function

#End Region


        ''' <summary>
        ''' Copies the Cancel value of the latest query, so a later query answered without
        ''' cancelling clears the flag again.
        ''' </summary>
        Private Sub m_PlugIn_QueryProcessingEvent(sender As Object, e As QueryProcessingEventArgs) Handles m_PlugIn.QueryProcessingEvent
            m_Cancelled = e.Cancel
        End Sub
    End Class

End Namespace
