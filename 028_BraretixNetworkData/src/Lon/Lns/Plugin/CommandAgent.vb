' Holds the plug-in command registrations (LNS ComponentApps) of one owner as a collection of
' LnsPluginCommandInfo that a loader fills. The owner is a device template, a network, a LonMark
' object or an object server. Each public constructor passes its owner and the matching LNS
' interop object to the private constructor, which builds the loader. For a network owner, a
' Loading handler also reopens the network and repoints the loader before each load. Add and
' remove act first on the LNS ComponentApps collection returned by GetComponentApps and then on
' the local collection. A lookup that hits a deleted-object COM error reloads the collection and
' retries, unless the owner itself is gone.
Imports System.Reflection
Imports Braretix.Shared.Runtime

Namespace Lon.Lns.Plugin
    Public Class CommandAgent
        Inherits RootEntity
        Implements IDisposable


#Region "Fields"

        ''' <summary>
        ''' The owner's runtime type decides which interop object supplies ComponentApps and how
        ''' deletion of the owner is checked.
        ''' </summary>
        Private m_Owner As RootEntity
        Private m_PluginCommandInfos As GenericNetworkObjectCollection(Of LnsPluginCommandInfo)
        Private m_Disposed As Boolean = False

#End Region

#Region "Properties"

        Public Overrides Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property
        Private m_Name As String = String.Empty

        Public Overrides ReadOnly Property QueryPath() As String
            Get
                Return m_QueryPath
            End Get
        End Property
        ''' <summary>
        ''' Stays empty; no code in this class assigns it.
        ''' </summary>
        Private m_QueryPath As String = String.Empty

        Public ReadOnly Property PluginCommandInfos() As GenericNetworkObjectCollection(Of LnsPluginCommandInfo)
            Get
                Return m_PluginCommandInfos
            End Get
        End Property

        Public Property Disposed() As Boolean
            Get
                Return m_Disposed
            End Get
            Private Set(ByVal value As Boolean)
                m_Disposed = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Each public constructor fixes which interop object holds the ComponentApps collection
        ''' for this agent.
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

        Private Sub New(ByVal owner As RootEntity, ByVal collectionOwner As Object)
            ' The base receives Nothing; the owner is kept only in m_Owner.
            MyBase.New(Nothing)
            m_Owner = owner
            LoadCollection(collectionOwner)
        End Sub

        Private Sub LoadCollection(ByVal owner As Object)
            ' The loader receives the interop object, the member name "ComponentApps" and the item
            ' type LnsPluginCommandInfo.
            Dim loader As New LnsEntityCollectionLoader(owner, "ComponentApps", GetType(LnsPluginCommandInfo))
            ' When the owner is a network, each load first opens the network and points
            ' the loader at its current system object.
            If TypeOf m_Owner Is LnsNetwork Then
                AddHandler loader.Loading, New LnsEntityCollectionLoader.LoadingEventHandler(AddressOf OnComponentAppsCollectionLoading)
            End If
            m_PluginCommandInfos = New GenericNetworkObjectCollection(Of LnsPluginCommandInfo)(Me, "Plug-In Command Infos", loader)
            SubObjects.Add(m_PluginCommandInfos)
        End Sub


        ''' <summary>
        ''' Only the first call does cleanup. For a network owner, the Loading handler added in
        ''' LoadCollection is removed so that the loader no longer references this agent, and then
        ''' the collection is reinitialized and cleared. Disposed becomes True even when disposing
        ''' is False.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Disposed Then
                If disposing Then
                    If (Not m_Owner Is Nothing AndAlso TypeOf m_Owner Is LnsNetwork) Then
                        RemoveHandler DirectCast(m_PluginCommandInfos.CollectionLoader, LnsEntityCollectionLoader).Loading, AddressOf OnComponentAppsCollectionLoading
                    End If
                    m_PluginCommandInfos.Reinitialize()
                    m_PluginCommandInfos.Clear()
                End If
            End If
            Me.Disposed = True
        End Sub

#Region " IDisposable Support "
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' The loader's LnsObject is replaced on every load, so after the network reopens, entries
        ''' come from the system object returned now rather than the one given at construction.
        ''' </summary>
        Private Sub OnComponentAppsCollectionLoading(ByVal sender As Object, ByVal e As EventArgs)
            CType(m_Owner, LnsNetwork).Open()
            CType(m_PluginCommandInfos.CollectionLoader, LnsEntityCollectionLoader).LnsObject = CType(m_Owner, LnsNetwork).LnsInteropSystem
        End Sub

        ''' <summary>
        ''' Matching by name follows the rules of GenericNetworkObjectCollection.Contains.
        ''' </summary>
        Public Function IsCommandNameInUse(ByVal name As String) As Boolean
            Return Me.PluginCommandInfos.Contains(name)
        End Function

        Public Function AddPluginCommand(ByVal info As LnsObjectCreationInfo) As LnsPluginCommandInfo
            ' AddTo acts on the owner's LNS ComponentApps. When it returns Nothing, no local entry
            ' is added and Nothing is returned.
            Dim newInterop As Echelon.LNS.Interop.LcaComponentApp = info.AddTo(Me.GetComponentApps())
            If newInterop Is Nothing Then
                Return Nothing
            End If
            Dim command As LnsPluginCommandInfo = New LnsPluginCommandInfo(Me, newInterop)
            Me.PluginCommandInfos.Add(command)
            Return command
        End Function

        ''' <summary>
        ''' Returns the first entry whose ActiveX name, command id and class id all equal the
        ''' arguments. Returns Nothing when no entry matches.
        ''' </summary>
        Public Function GetPluginCommand(ByVal plugInActiveXName As String, ByVal command As CommandId, _
            ByVal classId As LnsClassId) As LnsPluginCommandInfo

            Dim setcmd As LnsPluginCommandInfo
            For Each setcmd In Me.PluginCommandInfos
                Try
                    If setcmd.PluginActiveXName.Equals(plugInActiveXName) AndAlso setcmd.CommandId.Equals(command) AndAlso setcmd.LnsObjectClassId.Equals(classId) Then
                        Return setcmd
                    End If
                Catch ex As System.Runtime.InteropServices.COMException
                    ' If a deleted-object error comes while the owner still exists, the collection
                    ' is reloaded and the search starts over through a recursive call. If the
                    ' owner itself is deleted, the error is rethrown to the caller.
                    If Me.IsLnsObjectDeletedException(ex) Then
                        If Me.IsLnsObjectDeleted Then
                            Throw
                        Else
                            Me.PluginCommandInfos.Reinitialize()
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
        ''' Clears DefaultCommandFlag on every entry with this command id and class id, whatever its
        ''' ActiveX name.
        ''' </summary>
        Public Sub ResetPluginCommandDefaultProperty(ByVal commandId As CommandId, _
            ByVal classId As LnsClassId)
            Dim cmd As LnsPluginCommandInfo
            For Each cmd In Me.PluginCommandInfos
                If cmd.CommandId = commandId AndAlso cmd.LnsObjectClassId = classId Then
                    cmd.DefaultCommandFlag = False
                End If
            Next
        End Sub


        ''' <summary>
        ''' Removes every entry whose ActiveX name matches info's, ignoring case through ToLower. A
        ''' Nothing info or an empty ActiveX name does nothing.
        ''' </summary>
        Public Sub RemovePluginCommand(ByVal info As CommandInfo)
            If Not info Is Nothing Then
                If String.IsNullOrEmpty(info.PluginActiveXName) Then
                    Exit Sub
                End If

                Try
                    ' Matches are collected first because removing from PluginCommandInfos inside
                    ' its own For Each would break the enumeration.
                    Dim removecmds As New List(Of LnsPluginCommandInfo)
                    Dim comp As LnsPluginCommandInfo
                    For Each comp In Me.PluginCommandInfos
                        If (info.PluginActiveXName.ToLower.Equals(comp.PluginActiveXName.ToLower)) Then
                            removecmds.Add(comp)
                        End If
                    Next

                    For Each comp In removecmds
                        Try
                            info.NotifyProcessChanged(New ProcessingEventArgs("Removing plug-in commands", _
                                                        String.Format("Removing the command '{0}' from the device template '{1}'", comp.Name, Me.Name), ProcessingEvents.ProcessingMethod))
                            ' The LNS entry is removed before the local entry. If the LNS removal
                            ' fails, the local entry is kept.
                            Me.GetComponentApps.Remove(comp.Name)
                            Me.PluginCommandInfos.Remove(comp)
                        Catch ex As OperationCanceledException
                            ' Cancellation ends the whole removal. Any other per-entry failure is
                            ' reported through info and logged, and the loop moves on to the next
                            ' entry.
                            Throw
                        Catch ex As Exception
                            info.NotifyProcessChanged(New ProcessingEventArgs("Removing plug-in commands", ex.Message, ProcessingEvents.Error))
                            ErrorManager.LogErrorBackgroundOnly(ex)
                        End Try
                    Next

                Catch ex As Exception
                    ' A cancellation rethrown from the inner loop also reaches this handler, so it
                    ' is reported as an error before it propagates.
                    info.NotifyProcessChanged(New ProcessingEventArgs("Removing plug-in commands", ex.Message, ProcessingEvents.Error))
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Takes ComponentApps from the interop object that matches the owner's type, and returns
        ''' Nothing for any other owner type.
        ''' </summary>
        Private Function GetComponentApps() As Echelon.LNS.Interop.LcaComponentApps
            If TypeOf Me.m_Owner Is LnsDeviceTemplate Then
                Return CType(Me.m_Owner, LnsDeviceTemplate).LnsInteropDeviceTemplate.ComponentApps
            ElseIf TypeOf Me.m_Owner Is LnsLonMarkObject Then
                Return CType(Me.m_Owner, LnsLonMarkObject).LnsInteropLonMarkObject.ComponentApps
            ElseIf TypeOf Me.m_Owner Is LnsNetwork Then
                Return CType(Me.m_Owner, LnsNetwork).LnsInteropSystem.ComponentApps
            ElseIf TypeOf Me.m_Owner Is LnsObjectServer Then
                Return CType(Me.m_Owner, LnsObjectServer).LnsInteropObjectServer.ComponentApps
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Probes the owner's interop object by reading a property: "Interface" for a device
        ''' template, "TypeIndex" for a LonMark object. Other owner types are never reported as
        ''' deleted.
        ''' </summary>
        Private Function IsLnsObjectDeleted() As Boolean
            If TypeOf Me.m_Owner Is LnsDeviceTemplate Then
                Return CommandAgent.IsLnsObjectDeleted(CType(Me.m_Owner, LnsDeviceTemplate).LnsInteropDeviceTemplate, "Interface", Reflection.BindingFlags.GetProperty)
            ElseIf TypeOf Me.m_Owner Is LnsLonMarkObject Then
                Return CommandAgent.IsLnsObjectDeleted(CType(Me.m_Owner, LnsLonMarkObject).LnsInteropLonMarkObject, "TypeIndex", Reflection.BindingFlags.GetProperty)
            End If
            Return False
        End Function

        ''' <summary>
        ''' A successful read means the object still exists. InvokeMember wraps the member's
        ''' exception in a TargetInvocationException, which is why the inner exception is the one
        ''' tested.
        ''' </summary>
        Friend Shared Function IsLnsObjectDeleted(ByVal lnsObject As Object, ByVal invokeMemberName As String, ByVal flag As Reflection.BindingFlags) As Boolean
            Try
                Dim bytesPresent As Object = lnsObject.GetType().InvokeMember(invokeMemberName, flag, Nothing, lnsObject, Nothing)
                Return False
            Catch exEx As Exception
                Return CommandAgent.IsLnsObjectDeletedException(TryCast(exEx.InnerException, System.Runtime.InteropServices.COMException))
            End Try
        End Function

        Friend Shared Function IsLnsObjectDeletedException(ByVal ex As System.Runtime.InteropServices.COMException) As Boolean
            ' Subtracts &H80040000 from ErrorCode and compares the result with 17096. A Nothing
            ' exception or any other code gives False.
            If Not ex Is Nothing AndAlso ex.ErrorCode - &H80040000 = 17096 Then
                Return True
            End If
            Return False
        End Function

#End Region

    End Class
End Namespace
