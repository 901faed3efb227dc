' Describes plug-in commands as LNS object-creation records and keeps them in a list owned by a
' plug-in. Each CommandInfo stores its settings in three keyed groups inherited from
' LnsObjectCreationInfo: main-method arguments, new-object members and general properties. Its
' typed properties only cast and forward to those entries. Building a CommandInfo adds it to its
' plug-in's Commands list, so the plug-in must exist first. CommandInfoCollection holds the
' commands and four more lists named by command kind, and attaches handlers to its Inserted and
' Removed events; disposing it disposes each command and then empties the list.
Imports System.ComponentModel
Imports Braretix.Network.Data.Lon.Lns
Imports Braretix.Network.Data.Lon.Lns.Plugin
Imports Braretix.Device.Data
Imports Braretix.Shared.Collections
Imports Braretix.Drivers.Technology
Imports System.Runtime.InteropServices

Namespace Lon.Lns.Plugin
    ''' <summary>
    ''' Abstract command tied to one PluginInfo; each concrete kind must supply Clone(owner) to copy
    ''' itself onto a given plug-in.
    ''' </summary>
    Public MustInherit Class CommandInfo
        Inherits LnsObjectCreationInfo

        ''' <summary>
        ''' Set once in the main constructor and never reassigned; the Friend Plugin property and
        ''' ProgramIds both read it.
        ''' </summary>
        Private m_Plugin As PluginInfo

        Public MustOverride Overloads Function Clone(ByVal owner As PluginInfo) As LnsObjectCreationInfo

        Friend ReadOnly Property Plugin() As PluginInfo
            Get
                Return Me.m_Plugin
            End Get
        End Property

        ''' <summary>
        ''' Nothing is stored per command: each call returns whatever the owning plug-in's
        ''' ProgramIds returns.
        ''' </summary>
        Public ReadOnly Property ProgramIds() As PowerList(Of ProgramIdInfoPlus)
            Get
                Return Me.Plugin.ProgramIds
            End Get
        End Property

        ''' <summary>
        ''' Kept in the general property group through AddProperty, unlike the other settings, which
        ''' sit among main-method arguments or new-object members.
        ''' </summary>
        Public Property Scope() As CommandScope

            Get
                ' CType of a Nothing entry yields the enum's zero value rather than an error,
                ' while a value of an unrelated type makes the cast throw.
                Return CType(Me.Properties("CommandScope").Value, CommandScope)
            End Get
            Set(ByVal value As CommandScope)
                Me.Properties("CommandScope").Value = value
            End Set
        End Property

        Public Property PluginActiveXName() As String
            Get
                Return CType(Me.MainMethodArguments("PluginActiveXName").Value, String)
            End Get
            Set(ByVal value As String)
                Me.MainMethodArguments("PluginActiveXName").Value = value
            End Set

        End Property

        Public Property CommandId() As CommandId
            Get
                Return CType(Me.NewObjectMembers("CommandId").Value, CommandId)
            End Get
            Set(ByVal value As CommandId)
                Me.NewObjectMembers("CommandId").Value = value
            End Set
        End Property

        Public Property LnsObjectClassId() As LnsClassId
            Get
                Return CType(Me.MainMethodArguments("LnsObjectClassId").Value, LnsClassId)
            End Get
            Set(ByVal value As LnsClassId)
                Me.MainMethodArguments("LnsObjectClassId").Value = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return CType(Me.MainMethodArguments("Name").Value, String)
            End Get
            Set(ByVal value As String)
                ' Writes only the main-method argument; the separate Name entry registered among
                ' the new-object members keeps the value the constructor gave it.
                Me.MainMethodArguments("Name").Value = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return CType(Me.NewObjectMembers("Description").Value, String)
            End Get
            Set(ByVal value As String)
                Me.NewObjectMembers("Description").Value = value
            End Set
        End Property

        Public Property DefaultCommandFlag() As Boolean
            Get
                ' Backed by the DefaultAppFlag key, not a key named after this property; a Nothing
                ' entry converts to False.
                Return CType(Me.NewObjectMembers("DefaultAppFlag").Value, Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me.NewObjectMembers("DefaultAppFlag").Value = value
            End Set
        End Property

        Public Property PluginVersion() As String
            Get
                ' Stored under VersionNumber, which the constructor registers from the plug-in and
                ' its Version property name rather than from an argument.
                Return CType(Me.NewObjectMembers("VersionNumber").Value, String)
            End Get
            Set(ByVal value As String)
                Me.NewObjectMembers("VersionNumber").Value = value
            End Set
        End Property

        Public Property ManufacturerId() As String
            Get
                Return CType(Me.NewObjectMembers("ManufacturerId").Value, String)
            End Get
            Set(ByVal value As String)
                Me.NewObjectMembers("ManufacturerId").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Main constructor, which every shorter overload reaches. owner must not be Nothing
        ''' because owner.Owner is read first; if that owner is not an Entity, TryCast hands the
        ''' base Nothing. The second base argument is a text naming the command being added or
        ''' updated.
        ''' </summary>
        Public Sub New(ByVal owner As PluginInfo, ByVal commandName As String, ByVal description As String, ByVal classId As LnsClassId, ByVal commandId As CommandId, ByVal commandScope As CommandScope, ByVal defaultCommand As Boolean)
            MyBase.New(TryCast(owner.Owner, Entity), String.Format("Adding or updating the plug-in command '{0}'", commandName))

            Me.m_Plugin = owner

            Me.AddMainMethodArgument("Name", commandName)
            ' Here the plug-in object and its ActiveXName property name are passed instead of a
            ' literal value, unlike Name and LnsObjectClassId.
            Me.AddMainMethodArgument("PluginActiveXName", owner, "ActiveXName", Nothing)
            Me.AddMainMethodArgument("LnsObjectClassId", classId)
            ' Description is registered even when empty (the shorter constructors pass
            ' String.Empty), so it can be read and set later.
            Me.AddNewObjectProperty("Description", description, Nothing)
            ' ManufacturerId and VersionNumber get the plug-in and a property name in the same
            ' order ObjectProperty's linked constructor takes (name, arguments, owner object,
            ' property name, property arguments), with no value of their own.
            Me.AddNewObjectProperty("ManufacturerId", Nothing, owner, "ManufacturerId", Nothing)
            Me.AddNewObjectProperty("CommandId", commandId, Nothing)
            Me.AddNewObjectProperty("VersionNumber", Nothing, owner, "Version", Nothing)
            Me.AddNewObjectProperty("DefaultAppFlag", defaultCommand, Nothing)
            ' Name is registered twice from commandName: once above as a main-method argument and
            ' once here as a new-object member.
            Me.AddNewObjectProperty("Name", commandName, Nothing)
            Me.AddProperty("CommandScope", commandScope, Nothing)

            ' The command joins owner.Commands as soon as it is built, so callers need not add it
            ' themselves; this constructor makes no check for an existing command of the same
            ' name.
            owner.Commands.Add(Me)
        End Sub

        Public Sub New(ByVal owner As PluginInfo, ByVal commandName As String, ByVal classId As LnsClassId, ByVal commandId As CommandId, ByVal commandScope As CommandScope, ByVal defaultCommand As Boolean)
            Me.New(owner, commandName, String.Empty, classId, commandId, commandScope, defaultCommand)

        End Sub

        Public Sub New(ByVal owner As PluginInfo, ByVal commandName As String, ByVal classId As LnsClassId, ByVal commandId As CommandId, ByVal commandScope As CommandScope)
            Me.New(owner, commandName, String.Empty, classId, commandId, commandScope, False)
        End Sub

        ''' <summary>
        ''' Defaults: empty description, CommandId.Configure, not the default command. The fully
        ''' qualified name is needed because CommandId is also the name of this class's own
        ''' property.
        ''' </summary>
        Public Sub New(ByVal owner As PluginInfo, ByVal commandName As String, ByVal classId As LnsClassId, ByVal commandScope As CommandScope)
            Me.New(owner, commandName, String.Empty, classId, Global.Braretix.Network.Data.Lon.Lns.Plugin.CommandId.Configure, commandScope, False)
        End Sub

        Public Sub New(ByVal owner As PluginInfo, ByVal commandName As String, ByVal commandScope As CommandScope)
            ' Example: New(plugin, "Setup", scope) gives description "", class AppDevice, command
            ' Configure and defaultCommand False, and the command is already in plugin.Commands.
            Me.New(owner, commandName, String.Empty, LnsClassId.AppDevice, Global.Braretix.Network.Data.Lon.Lns.Plugin.CommandId.Configure, commandScope, False)
        End Sub

        ''' <summary>
        ''' Makes only the base-class copy; copying a command onto another plug-in goes through the
        ''' Clone(owner) overload that each subclass supplies.
        ''' </summary>
        Public Overrides Function Clone() As LnsObjectCreationInfo
            Return MyBase.Clone()
        End Function
    End Class

    Partial Public Class CommandInfoCollection
        Inherits PowerList(Of CommandInfo)
        Implements IDisposable

        ''' <summary>
        ''' The plug-in this collection belongs to; set once in the constructor.
        ''' </summary>
        Private m_Owner As PluginInfo
        ''' <summary>
        ''' The four per-kind lists are created once in the constructor and never replaced, so their
        ''' read-only properties always hand out the same instances, whose contents callers can
        ''' still change.
        ''' </summary>
        Private m_LonMarkObjectCommands As PowerList(Of CommandInfo)
        Private m_DeviceCommands As PowerList(Of CommandInfo)
        Private m_SystemCommands As PowerList(Of CommandInfo)
        Private m_ObjectServerCommands As PowerList(Of CommandInfo)

        Public ReadOnly Property Owner() As PluginInfo
            Get
                Return Me.m_Owner
            End Get
        End Property

        Public ReadOnly Property LonMarkObjectCommands() As PowerList(Of CommandInfo)
            Get
                Return Me.m_LonMarkObjectCommands
            End Get
        End Property

        Public ReadOnly Property DeviceCommands() As PowerList(Of CommandInfo)
            Get
                Return Me.m_DeviceCommands
            End Get
        End Property

        Public ReadOnly Property SystemCommands() As PowerList(Of CommandInfo)
            Get
                Return Me.m_SystemCommands
            End Get
        End Property

        Public ReadOnly Property ObjectServerCommands() As PowerList(Of CommandInfo)
            Get
                Return Me.m_ObjectServerCommands
            End Get
        End Property

        ''' <summary>
        ''' The four lists are built before the Inserted and Removed handlers are attached, so they
        ''' already exist when the first of those events is handled.
        ''' </summary>
        Public Sub New(ByVal owner As PluginInfo)
            Me.m_LonMarkObjectCommands = New PowerList(Of CommandInfo)
            Me.m_DeviceCommands = New PowerList(Of CommandInfo)
            Me.m_SystemCommands = New PowerList(Of CommandInfo)
            Me.m_ObjectServerCommands = New PowerList(Of Plugin.CommandInfo)
            Me.m_Owner = owner
            AddHandler MyBase.Inserted, AddressOf CommandInfoCollection_Inserted
            AddHandler MyBase.Removed, AddressOf CommandInfoCollection_Removed
        End Sub

#Region " IDisposable Support "

        ''' <summary>
        ''' Set by the first Dispose call so that later calls skip the cleanup.
        ''' </summary>
        Private m_DisposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Commands are disposed one by one before Clear, because clearing inside the For Each
            ' would change the list while it is being enumerated.
            If Not Me.m_DisposedValue Then
                If disposing Then
                    Dim item As CommandInfo
                    For Each item In Me
                        item.Dispose()
                    Next item
                    Me.Clear()
                End If
            End If
            ' Set even when disposing is False, so a later Dispose(True) would not dispose the
            ' items.
            Me.m_DisposedValue = True
        End Sub

#End Region

#Region " IDisposable Members "

        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class
End Namespace
