Imports Braretix.Shared.Collections

Namespace Lon.Lns.Plugin

    ''' <summary>
    ''' An LNS plug-in: who makes it, the commands it adds to LNS and where. Registering adds the
    ''' commands and writes the plug-in's registry key through a CommandManager; each step is
    ''' reported by ProcessingEvent and each question by QueryProcessingEvent.
    ''' </summary>
    Public Class PluginInfo

        Public Event ProcessingEvent(ByVal sender As Object, ByVal e As ProcessingEventArgs)
        Public Event QueryProcessingEvent(ByVal sender As Object, ByVal e As QueryProcessingEventArgs)

        Private m_RegisterCommand As CommandInfo

        ''' <summary>
        ''' owner is the LNS object server or network the plug-in is registered on, or Nothing.
        ''' </summary>
        Public Sub New(ByVal owner As RootEntity)
            Me.Owner = owner
            Me.Commands = New CommandInfoCollection(Me)
        End Sub

        Public Property Owner As RootEntity
        <SupportedRegistryKey("Name")>
        Public Property Name As String
        <SupportedRegistryKey("Manufacturer")>
        Public Property ManufacturerName As String
        Public Property ManufacturerId As String
        Public Property ActiveXName As String
        <SupportedRegistryKey("Version")>
        Public Property Version As String
        Public Property Scope As PluginScope
        Public ReadOnly Property Commands As CommandInfoCollection
        Public ReadOnly Property ProgramIds As New PowerList(Of ProgramIdInfoPlus)
        Public ReadOnly Property FoldersToAddToCatalog As New List(Of String)

        ''' <summary>True while registering, False while unregistering.</summary>
        Public Property Registering As Boolean = True

        ''' <summary>Set once the registry key of the plug-in was written.</summary>
        Public Property RegistryUpdated As Boolean

        ''' <summary>
        ''' Registered on the whole object server rather than on one network.
        ''' </summary>
        Public ReadOnly Property GlobalRegistration As Boolean
            Get
                Return TypeOf Owner Is DataObjectServer
            End Get
        End Property

        Public Sub AddCommand(ByVal command As CommandInfo)
            If Not Commands.Contains(command) Then Commands.Add(command)
        End Sub

        ''' <summary>
        ''' The command LNS runs to register the plug-in, on the object server.
        ''' </summary>
        Public Function GetRegisterCommand() As CommandInfo
            If m_RegisterCommand Is Nothing Then
                m_RegisterCommand = New SystemCommandInfo(Me, Name, LnsClassId.ObjectServer, CommandId.Register, CommandScope.ObjectServer)
            End If
            Return m_RegisterCommand
        End Function

        ''' <summary>
        ''' Registers the plug-in on each network given, or on its owner when there is none.
        ''' </summary>
        Public Sub GlobalRegister(ByVal networks As GenericNetworkObjectCollection(Of Network))
            Registering = True
            RunSession(networks)
        End Sub

        Public Sub GlobalUnregister(ByVal networks As GenericNetworkObjectCollection(Of Network))
            Registering = False
            RunSession(networks)
        End Sub

        Private Sub RunSession(ByVal networks As GenericNetworkObjectCollection(Of Network))
            Dim title As String = String.Format("{1}egister the plug-in '{0}'", Name, IIf(Registering, "R", "Unr"))
            OnProcessingEvent(Me, New ProcessingEventArgs(title, title, ProcessingEvents.BeginSession, Math.Max(networks.Count, 1)))
            Dim manager As New CommandManager
            If networks.Count = 0 Then
                Register(manager)
            Else
                Dim previousOwner As RootEntity = Owner
                Try
                    For Each network As Network In networks
                        Owner = network
                        Register(manager)
                    Next
                Finally
                    Owner = previousOwner
                End Try
            End If
            OnProcessingEvent(Me, New ProcessingEventArgs(title, title, ProcessingEvents.EndSession))
        End Sub

        ''' <summary>
        ''' Adds (or removes) the plug-in's commands on its owner.
        ''' </summary>
        Protected Overridable Sub Register(ByVal manager As CommandManager)
            If Registering Then
                manager.AddGlobalPluginCommands(Me)
            Else
                manager.RemoveGlobalPluginCommands(Me)
                manager.UnregisterFromRegistry(Me)
            End If
        End Sub

        Public Overridable Sub OnProcessingEvent(ByVal sender As Object, ByVal e As ProcessingEventArgs)
            RaiseEvent ProcessingEvent(sender, e)
        End Sub

        Public Overridable Sub OnQueryProcessingEvent(ByVal sender As Object, ByVal e As QueryProcessingEventArgs)
            RaiseEvent QueryProcessingEvent(sender, e)
        End Sub

    End Class

    ''' <summary>
    ''' A plug-in for devices: its commands go on the device templates of its program ids, made
    ''' from their XIF files when missing.
    ''' </summary>
    Public Class DevicePluginInfo
        Inherits PluginInfo

        Public Sub New(ByVal owner As RootEntity)
            MyBase.New(owner)
        End Sub

        ''' <summary>Only the devices of the plug-in's program ids are offered.</summary>
        Public Property FilterDeviceTypes As Boolean

        ''' <summary>Ask before updating a template from a more recent XIF file.</summary>
        Public Property AskToUpdateDeviceTemplate As Boolean = True

        ''' <summary>The question about the program id being processed.</summary>
        Public Property ProgramIdQuestionArgs As New QuestionArgs

        Public Property UpdateTemplateYesToAll As Boolean
        Public Property UpdateTemplateNoToAll As Boolean

        ''' <summary>Set when a device template was updated from a XIF file.</summary>
        Public Property DeviceTemplateUpdated As Boolean

        ''' <summary>
        ''' Adds a command to the device templates (DeviceScope.Device) or to their LonMark objects.
        ''' </summary>
        Public Overloads Sub AddCommand(ByVal name As String, ByVal classId As LnsClassId, ByVal commandId As CommandId, ByVal defaultCommand As Boolean, ByVal scope As DeviceScope)
            If scope = DeviceScope.LonMarkObject Then
                AddCommand(New LonMarkObjectCommandInfo(Me, name, String.Empty, classId, commandId, defaultCommand))
            Else
                AddCommand(New DeviceCommandInfo(Me, name, String.Empty, classId, commandId, defaultCommand))
            End If
        End Sub

        Protected Overrides Sub Register(ByVal manager As CommandManager)
            If Registering Then
                manager.AddDevicePluginCommands(Me)
            Else
                manager.RemoveDevicePluginCommands(Me)
                manager.UnregisterFromRegistry(Me)
            End If
        End Sub

        ''' <summary>
        ''' An answer "to all" is kept for the questions that follow.
        ''' </summary>
        Public Overrides Sub OnQueryProcessingEvent(ByVal sender As Object, ByVal e As QueryProcessingEventArgs)
            MyBase.OnQueryProcessingEvent(sender, e)
            If e.QuestionResult IsNot Nothing Then
                If e.QuestionResult.Result = QuestionResults.YesToAll Then UpdateTemplateYesToAll = True
                If e.QuestionResult.Result = QuestionResults.NoToAll Then UpdateTemplateNoToAll = True
            End If
        End Sub

    End Class

End Namespace
