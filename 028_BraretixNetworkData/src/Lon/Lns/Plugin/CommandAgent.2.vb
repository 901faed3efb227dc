' Keeps a collection of LnsPluginCommandInfo objects over the ComponentApps of one LNS owner: a
' device template, network, LonMark object or object server. The public constructors hand the
' owner and its interop object to a private one, which builds the collection through an
' LnsEntityCollectionLoader. For a network owner, a Loading handler opens the network first, and
' Dispose detaches it. Add and remove change the interop ComponentApps before the cached
' collection. GetPluginCommand reinitializes the cache and retries when an entry refers to a
' deleted LNS object but the owner still exists.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports Braretix.Shared.Network.Data.Extensions
Imports Braretix.Shared.Runtime

Namespace Lon.Lns.Plugin

    Public Class CommandAgent
        Inherits RootEntity
        Implements IDisposable

#Region " Network Object Implementation "

        Private m_Name As String = String.Empty
        Public Overrides Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        Private m_QueryPath As String = String.Empty
        Public Overrides ReadOnly Property QueryPath() As String
            Get
                Return m_QueryPath
            End Get
        End Property

#End Region

        Public ReadOnly Property PluginCommandInfos() As GenericNetworkObjectCollection(Of LnsPluginCommandInfo)
            Get
                Return m_PluginCommandInfos
            End Get
        End Property
        Private m_PluginCommandInfos As GenericNetworkObjectCollection(Of LnsPluginCommandInfo)

        ''' <summary>
        ''' The public constructors differ only in which interop property of the owner is given to
        ''' the loader.
        ''' </summary>
        Public Sub New(ByVal owner As LnsDeviceTemplate)
            Me.New(owner, owner.LnsInteropDeviceTemplate)
        End Sub
        Public Sub New(ByVal owner As LnsNetwork)
            Me.New(owner, owner.LnsInteropSystem)
        End Sub
        Public Sub New(ByVal owner As LnsLonMarkObject)
            Me.New(owner, owner.LnsInteropLonMarkObject)
        End Sub
        Public Sub New(ByVal owner As LnsObjectServer)
            Me.New(owner, owner.LnsInteropObjectServer)
        End Sub

        ''' <summary>
        ''' The base gets Nothing and the owner is kept in m_Owner. It is assigned before
        ''' LoadCollection because LoadCollection tests its type, and GetComponentApps and
        ''' IsLnsObjectDeleted switch on it later.
        ''' </summary>
        Private Sub New(ByVal owner As RootEntity, ByVal collectionOwner As Object)
            MyBase.New(Nothing)
            m_Owner = owner
            LoadCollection(collectionOwner)
        End Sub

        Private Sub LoadCollection(ByVal owner As Object)
            ' The loader is given the owner's interop object, the member name ComponentApps and
            ' the wrapper type LnsPluginCommandInfo.
            Dim collectionLoader As New LnsEntityCollectionLoader(owner, "ComponentApps", GetType(LnsPluginCommandInfo))
            ' Only a network owner gets the Loading hook, and Dispose removes it for that owner.
            If TypeOf m_Owner Is LnsNetwork Then
                AddHandler collectionLoader.Loading, AddressOf OnComponentAppsCollectionLoading
            End If
            ' The collection is owned by this agent and also registered in SubObjects.
            m_PluginCommandInfos = New GenericNetworkObjectCollection(Of LnsPluginCommandInfo)(Me, "Plug-In Command Infos", collectionLoader)
            SubObjects.Add(m_PluginCommandInfos)
        End Sub

#Region " IDispose implementation "

        Private m_Disposed As Boolean = False
        Public Property Disposed() As Boolean
            Get
                Return m_Disposed
            End Get
            Private Set(ByVal value As Boolean)
                m_Disposed = value
            End Set
        End Property

        ''' <summary>
        ''' Cleanup runs only on the first call. Disposed is set afterwards whether or not disposing
        ''' was True, so a first call with False permanently skips the handler removal and the cache
        ''' reset.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me.Disposed Then
                If (disposing) Then
                    If (Not m_Owner Is Nothing AndAlso TypeOf m_Owner Is LnsNetwork) Then
                        RemoveHandler CType(m_PluginCommandInfos.CollectionLoader, LnsEntityCollectionLoader).Loading, AddressOf OnComponentAppsCollectionLoading
                    End If

                    m_PluginCommandInfos.Reinitialize()
                    m_PluginCommandInfos.Clear()
                End If
            End If
            Me.Disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        ''' <summary>
        ''' Opens the network when the loader raises Loading. It then points the loader at the
        ''' current LnsInteropSystem instead of the system object captured when the agent was built.
        ''' </summary>
        Private Sub OnComponentAppsCollectionLoading(ByVal sender As Object, ByVal e As EventArgs)
            CType(m_Owner, LnsNetwork).Open()
            CType(m_PluginCommandInfos.CollectionLoader, LnsEntityCollectionLoader).LnsObject = CType(m_Owner, LnsNetwork).LnsInteropSystem
        End Sub

        ''' <summary>
        ''' Delegates to the collection's Contains overload taking a string, so the matching rules
        ''' are the collection's.
        ''' </summary>
        Public Function IsCommandNameInUse(ByVal name As String) As Boolean
            Return Me.PluginCommandInfos.Contains(name)
        End Function

        ''' <summary>
        ''' The creation info adds the component app to the owner's interop collection first. Only a
        ''' non-Nothing result is wrapped and appended to the cache, so a Nothing return leaves the
        ''' cache unchanged.
        ''' </summary>
        Public Function AddPluginCommand(ByVal info As LnsObjectCreationInfo) As LnsPluginCommandInfo
            Dim commandInfo As Echelon.LNS.Interop.LcaComponentApp = DirectCast(info.AddTo(Me.GetComponentApps), Echelon.LNS.Interop.LcaComponentApp)
            If (commandInfo Is Nothing) Then Return Nothing

            'Build a complete plug-in command object
            Dim pluginCommand As New LnsPluginCommandInfo(Me, commandInfo)
            Me.PluginCommandInfos.Add(pluginCommand)
            Return pluginCommand
        End Function

        ''' <summary>
        ''' Linear search in which PluginActiveXName (case-sensitive String.Equals), CommandId and
        ''' LnsObjectClassId must all match; the first match wins and Nothing means none. A
        ''' deleted-object COMException is rethrown if the owner itself is gone. Otherwise a cached
        ''' entry is taken as stale, and the cache is reinitialized and the whole search restarted.
        ''' </summary>
        Public Function GetPluginCommand(ByVal plugInActiveXName As String, ByVal command As CommandId, ByVal classId As LnsClassId) As LnsPluginCommandInfo

            For Each pluginCommand As LnsPluginCommandInfo In Me.PluginCommandInfos
                Try
                    If (pluginCommand.PluginActiveXName.Equals(plugInActiveXName)) Then
                        If (pluginCommand.CommandId.Equals(command)) Then
                            If (pluginCommand.LnsObjectClassId.Equals(classId)) Then
                                ' Exact match
                                Return pluginCommand
                            End If
                        End If
                    End If
                Catch comEx As COMException
                    If (IsLnsObjectDeletedException(comEx)) Then
                        If (Me.IsLnsObjectDeleted()) Then
                            Throw
                        Else
                            Me.PluginCommandInfos.Reinitialize()
                            ' The recursive call walks the reinitialized collection, and returning
                            ' its result also leaves the For Each over the old contents.
                            Return Me.GetPluginCommand(plugInActiveXName, command, classId)
                        End If
                    Else
                        Throw
                    End If
                Catch ex As Exception
                    Throw
                End Try
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Resets the DefaultPluginFlag to FALSE from existing commands which match commandId and classId.
        ''' </summary>
        ''' <param name="commandId">The same commandId.</param>
        ''' <param name="classId">The same classId.</param>
        ''' <remarks>Must be called before the new plug-in command creation (where DefaultPluginFlag is set to FALSE).</remarks>
        Public Sub ResetPluginCommandDefaultProperty(ByVal commandId As CommandId, ByVal classId As LnsClassId)
            ' Every command matching both ids is cleared, not only the first.
            For Each pluginCommand As LnsPluginCommandInfo In Me.PluginCommandInfos
                If (pluginCommand.CommandId = commandId) Then
                    If (pluginCommand.LnsObjectClassId = classId) Then
                        pluginCommand.DefaultCommandFlag = False
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Removes every command whose PluginActiveXName equals info's ignoring case, and reports
        ''' progress through info. Nothing, or an empty name, does nothing.
        ''' </summary>
        Public Sub RemovePluginCommand(ByVal info As CommandInfo)
            '   Exclude plug-in with no 'PluginActiveXName'
            If (Not info Is Nothing AndAlso Not String.IsNullOrEmpty(info.PluginActiveXName)) Then
                Try
                    '   First retrieve all commands having the same PluginActiveXName
                    Dim commands As New List(Of LnsPluginCommandInfo)
                    ' Matches are gathered before any removal so the cache is not modified while
                    ' it is being enumerated.
                    For Each pluginCommand As LnsPluginCommandInfo In Me.PluginCommandInfos
                        If (info.PluginActiveXName.ToLower().Equals(pluginCommand.PluginActiveXName.ToLower())) Then
                            commands.Add(pluginCommand)
                        End If
                    Next

                    For Each cmd As LnsPluginCommandInfo In commands
                        '   Then remove all found objects from the database & network
                        Try
                            info.NotifyProcessChanged(New ProcessingEventArgs("Removing plug-in commands", String.Format("Removing the command '{0}' from the device template '{1}'", cmd.Name, Me.Name), ProcessingEvents.ProcessingMethod))
                            ' Removed from the interop collection before the cache. If the first
                            ' call fails, the entry stays in both.
                            Me.GetComponentApps().Remove(cmd.Name)
                            Me.PluginCommandInfos.Remove(cmd)
                        Catch ex As System.OperationCanceledException
                            Throw
                        Catch ex As Exception
                            info.NotifyProcessChanged(New ProcessingEventArgs("Removing plug-in commands", ex.Message, ProcessingEvents.Error))
                            ErrorManager.LogErrorBackgroundOnly(ex)
                        End Try
                    Next
                Catch ex As Exception
                    ' Reached by enumeration errors and also by the rethrown
                    ' OperationCanceledException, which is therefore reported as an error and
                    ' logged before it propagates.
                    info.NotifyProcessChanged(New ProcessingEventArgs("Removing plug-in commands", ex.Message, ProcessingEvents.Error))
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Chooses the interop ComponentApps by owner type; any other owner gives Nothing.
        ''' </summary>
        Private Function GetComponentApps() As Echelon.LNS.Interop.LcaComponentApps

            If (TypeOf m_Owner Is LnsDeviceTemplate) Then
                Return CType(CType(m_Owner, LnsDeviceTemplate).LnsInteropDeviceTemplate.ComponentApps, Echelon.LNS.Interop.LcaComponentApps)
            ElseIf (TypeOf m_Owner Is LnsLonMarkObject) Then
                Return CType(CType(m_Owner, LnsLonMarkObject).LnsInteropLonMarkObject.ComponentApps, Echelon.LNS.Interop.LcaComponentApps)
            ElseIf (TypeOf m_Owner Is LnsNetwork) Then
                Return CType(CType(m_Owner, LnsNetwork).LnsInteropSystem.ComponentApps, Echelon.LNS.Interop.LcaComponentApps)
            ElseIf (TypeOf m_Owner Is LnsObjectServer) Then
                Return CType(CType(m_Owner, LnsObjectServer).LnsInteropObjectServer.ComponentApps, Echelon.LNS.Interop.LcaComponentApps)
            Else
                ' Scope not supported.
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Only device template and LonMark object owners are probed, by reading their Interface
        ''' and TypeIndex properties. Network and object server owners give False, so
        ''' GetPluginCommand treats the error as a stale entry and retries.
        ''' </summary>
        Private Function IsLnsObjectDeleted() As Boolean
            Select Case True
                Case TypeOf m_Owner Is LnsDeviceTemplate
                    Return IsLnsObjectDeleted(CType(m_Owner, LnsDeviceTemplate).LnsInteropDeviceTemplate, "Interface", BindingFlags.GetProperty)
                Case TypeOf m_Owner Is LnsLonMarkObject
                    Return IsLnsObjectDeleted(CType(m_Owner, LnsLonMarkObject).LnsInteropLonMarkObject, "TypeIndex", BindingFlags.GetProperty)
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Indicates if the lns object is valid.
        ''' </summary>
        ''' <param name="lnsObject">Lns object to verify.</param>
        ''' <param name="invokeMemberName">Name of the method/property/field to execute.</param>
        ''' <returns>False if COM exception confirming that the lns object is deleted occurs.</returns>
        Friend Shared Function IsLnsObjectDeleted(ByVal lnsObject As Object, ByVal invokeMemberName As String, ByVal flag As BindingFlags) As Boolean
            ' A successful read returns False. For any exception only its InnerException is
            ' examined, so a missing or non-COM inner exception also yields False.
            Try
                ' This test throws a COM exception if the object was deleted.
                lnsObject.GetType().InvokeMember(invokeMemberName, flag, Nothing, lnsObject, Nothing)
                Return False
            Catch ex As Exception
                Return IsLnsObjectDeletedException(TryCast(ex.InnerException, System.Runtime.InteropServices.COMException))
            End Try
        End Function

        ''' <summary>
        ''' Removes a fixed base from the HRESULT and compares the remainder with a single code.
        ''' Example: ErrorCode &amp;H800442B8 minus &amp;H80040000 leaves &amp;H42B8, which gives
        ''' True; Nothing gives False.
        ''' </summary>
        Friend Shared Function IsLnsObjectDeletedException(ByVal ex As System.Runtime.InteropServices.COMException) As Boolean
            If (Not ex Is Nothing) Then
                Dim value As Integer = ex.ErrorCode - &H80040000

                Select Case value
                    Case &H42B8
                        Return True
                End Select
            End If
            Return False
        End Function

    End Class

End Namespace
