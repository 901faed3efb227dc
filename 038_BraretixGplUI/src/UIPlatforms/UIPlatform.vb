' Provides the abstract base for a device-specific UI layer that plugs object properties, context
' actions, shape lifecycle checks and ribbon or "Link To" menu tools into a GplApplication. The
' constructor subscribes to application, debugger and project shape events, and Initialize must
' then be called to fill the registries through the overridable Create* methods. Each registration
' is recorded in a local list or dictionary as well as in the shared ObjectActionManager or the
' toolbar manager, so that Dispose can undo all of it. Shape events are dispatched by walking the
' shape's runtime type up through its base types to the handlers registered per type. Extensions
' registered per concrete platform type are created lazily and share the tool creation, update and
' removal passes.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Debug
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.Documents
Imports Braretix.Gpl.UI.Forms
Imports Braretix.Gpl.UI.My.Resources
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.Common.Formats
Imports Braretix.Gpl.UI.UIPlatforms.Common.ResourceViewers
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers
Imports Braretix.Gpl.UI.UIPlatforms.Views
Imports Braretix.Network.Data
Imports Infragistics.Win.UltraWinToolbars
Imports System.Drawing.Design
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Platforms

Namespace UIPlatforms

    Public MustInherit Class UIPlatform
        Implements IDisposable

        ''' <summary>
        ''' Shared by every instance: each pair holds the exact platform type being extended and the
        ''' UIPlatformExtension type to construct for it.
        ''' </summary>
        Private Shared _RegisteredExtensionTypes As New List(Of Tuple(Of Type, Type))

#Region "Private member"

        ''' <summary>
        ''' Set once in the constructor. Almost every member reaches the project manager, toolbars,
        ''' device platform and main form through it.
        ''' </summary>
        Private m_Application As GplApplication
        ''' <summary>
        ''' Guards Dispose so that a second call returns at once instead of unregistering and
        ''' closing things twice.
        ''' </summary>
        Private m_IsDisposed As Boolean

        ''' <summary>
        ''' Maps an event type to the shape type a callback was registered for and the callbacks
        ''' registered under that pair. Filled by RegisterCancellableShapeManagementHandler and read
        ''' by CallCancellableShapeManagementMethods.
        ''' </summary>
        Private m_CancellableShapeManagementMethods As New Dictionary(Of ShapeManagementEventType, Dictionary(Of Type, List(Of CancellableShapeManagementCallback)))
        ''' <summary>
        ''' Same shape as the cancellable map, but for after-the-fact notifications. Lookups here
        ''' also match handlers registered against interfaces.
        ''' </summary>
        Private m_ShapeManagementMethods As New Dictionary(Of ShapeManagementEventType, Dictionary(Of Type, List(Of ShapeManagementCallback)))
        ''' <summary>
        ''' Keeps at most one open trend log window per LiveTrendLog block. Entries are removed when
        ''' the window closes, so a closed window is never reused.
        ''' </summary>
        Private m_TrendLogWindows As New Dictionary(Of LiveTrendLog, TrendLogView)
        ''' <summary>
        ''' Ribbon tools added through RegisterPlatformTool, kept so that UpdatePlatformTools and
        ''' UnregisterAllPlatformTools can reach them.
        ''' </summary>
        Private m_PlatformMenuTools As New List(Of MenuToolInfo)
        ''' <summary>
        ''' Local record of every action pushed into ObjectActionManager, keyed by the
        ''' surrogate-resolved type, so that Dispose can unregister exactly those actions.
        ''' </summary>
        Private m_RegisteredObjectActions As New Dictionary(Of Type, List(Of ObjectActionInfo))
        ''' <summary>
        ''' Local record of every property pushed into ObjectActionManager, keyed by the type
        ''' exactly as passed in, for unregistration in Dispose.
        ''' </summary>
        Private m_RegisteredObjectProperties As New Dictionary(Of Type, List(Of ObjectPropertyInfo))
        ''' <summary>
        ''' Kept as a field because OnEditText reuses the editor attached to this property.
        ''' </summary>
        Private m_TextShapeTextProperty As ObjectPropertyInfo
        ''' <summary>
        ''' Tools placed in the "LinkTo" popup. OnLinkToMenuClicked searches this list to find the
        ''' callback for a clicked key.
        ''' </summary>
        Private m_LinkToMenuTools As New List(Of LinkToMenuToolInfo)
        ''' <summary>
        ''' Forms opened on behalf of the platform. Dispose closes and disposes every form in this
        ''' list.
        ''' </summary>
        Private m_ActivitedForms As New List(Of Form)

        ''' <summary>
        ''' Stays Nothing until GetPlatformExtensions first runs, then holds the cached extension
        ''' instances.
        ''' </summary>
        Private m_Extensions As List(Of UIPlatformExtension)
        ''' <summary>
        ''' Exact shape types for which AcquireShapesWithOptions shows the quantity and start number
        ''' dialog.
        ''' </summary>
        Private m_SupportedShapeTypesForCreationWithOptions As New List(Of Type)
        ''' <summary>
        ''' Assigned only by derived classes through the protected setter, and disposed in Dispose.
        ''' </summary>
        Private m_ResourcesTreeDisplayer As CommonObjectTreeDisplayer

        ''' <summary>
        ''' Created eagerly with the instance and exposed read-only through RecentUnitManager.
        ''' </summary>
        Private m_RecentUnitManager As RecentUnitManager = New RecentUnitManager()


#End Region

        ''' <summary>
        ''' Implemented by each device platform to show information about its device.
        ''' </summary>
        Public MustOverride Sub DisplayDeviceInformation()

        ''' <summary>
        ''' Implemented by each platform to supply the XML used to build its default toolbox.
        ''' </summary>
        Public MustOverride Function GetDefaultToolboxXml() As String

#Region "Properties"

        ''' <summary>
        ''' Callers may add their own forms to this list. Dispose will then close and dispose them
        ''' together with the platform.
        ''' </summary>
        Public ReadOnly Property ActivitedForms As List(Of Form)
            Get
                Return m_ActivitedForms
            End Get
        End Property

        Public ReadOnly Property Application As GplApplication
            Get
                Return m_Application
            End Get
        End Property

        ''' <summary>
        ''' Defaults to True. A derived platform overrides this to report whether device information
        ''' can be shown without a connected device.
        ''' </summary>
        Public Overridable ReadOnly Property SupportsOfflineDeviceInformation As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Auto increment mode of the platform
        ''' </summary>
        Public Overridable Property AutoIncrementMode As CodeLibrary.AutoIncrementMode
            Get
                ' The ribbon state button "AutoIncrementNumber" holds this setting, so the getter
                ' reads the tool's checked state instead of a field. A missing tool or one of
                ' another type makes the cast fail.
                If DirectCast(Application.ToolBars.Tools("AutoIncrementNumber"), StateButtonTool).Checked = True Then
                    Return CodeLibrary.AutoIncrementMode.Increment
                Else
                    Return CodeLibrary.AutoIncrementMode.None
                End If
            End Get
            Set(ByVal value As CodeLibrary.AutoIncrementMode)
                ' Only the yes-or-no answer of AllowsAutoIncrement is stored, so any mode that
                ' allows incrementing reads back as Increment and every other mode reads back as
                ' None.
                DirectCast(Application.ToolBars.Tools("AutoIncrementNumber"), StateButtonTool).Checked = CodeLibrary.AutoIncrementModeHelper.AllowsAutoIncrement(value)
            End Set
        End Property

        ''' <summary>
        ''' May be Nothing. ShowContextMenuOnRecentUnitList and Dispose both check for that before
        ''' using it.
        ''' </summary>
        Public Property ResourcesTreeDisplayer As CommonObjectTreeDisplayer
            Get
                Return m_ResourcesTreeDisplayer
            End Get
            Protected Set(value As CommonObjectTreeDisplayer)
                m_ResourcesTreeDisplayer = value
            End Set
        End Property

        Public ReadOnly Property RecentUnitManager As RecentUnitManager
            Get
                Return m_RecentUnitManager
            End Get
        End Property

#End Region

#Region "Ctor"

        ''' <summary>
        ''' Handlers are added here and removed in Dispose with the same AddressOf targets, so the
        ''' subscribe and unsubscribe lists must be changed together.
        ''' </summary>
        Public Sub New(ByVal application As GplApplication)
            m_Application = application

            ' Register for the events of the project manager
            AddHandler application.ProjectConflictResolving, AddressOf OnProjectConflictResolving
            AddHandler application.ProjectChanged, AddressOf OnProjectChanged
            ' The debugger handler is attached only when a device platform exists at construction
            ' time. Dispose repeats the same check before removing it.
            If application.DevicePlatform IsNot Nothing Then
                AddHandler application.DevicePlatform.Debugger.DebugPointUpdateReceived, AddressOf OnDebugPointReceived
            End If
            ' Only shape events are attached here. The batch update handlers are attached by
            ' OnProjectChanged when the application reports a project change.
            AttachToShapeEvents()

        End Sub

#End Region

#Region "Platform extensions"

        ''' <summary>
        ''' Must be called before GetPlatformExtensions first runs on an instance, because the
        ''' extension list is built once and cached.
        ''' </summary>
        Public Shared Sub RegisterPlatformExtension(ByVal extendedType As Type, ByVal extensionType As Type)
            _RegisteredExtensionTypes.Add(New Tuple(Of Type, Type)(extendedType, extensionType))
        End Sub

        ''' <summary>
        ''' Builds the list on the first call and returns the same list afterwards. The match uses
        ''' "Is" on the exact runtime type, so an extension registered for a base platform class is
        ''' not created for a subclass. Each extension type needs a constructor that takes the
        ''' platform instance.
        ''' </summary>
        Public Function GetPlatformExtensions() As IEnumerable(Of UIPlatformExtension)
            If m_Extensions IsNot Nothing Then Return m_Extensions
            m_Extensions = New List(Of UIPlatformExtension)
            For Each extensionInfo As Tuple(Of Type, Type) In _RegisteredExtensionTypes
                If extensionInfo.Item1 Is Me.GetType() Then
                    m_Extensions.Add(DirectCast(Activator.CreateInstance(extensionInfo.Item2, Me), UIPlatformExtension))
                End If
            Next
            Return m_Extensions
        End Function

        ''' <summary>
        ''' Hook for derived classes, called by Dispose after the tools and the tree displayer are
        ''' released and before the owned forms are closed.
        ''' </summary>
        Protected Overridable Sub InternalDispose()

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_IsDisposed = True Then
                Return
            End If

            ' Extensions are disposed first, and only those that implement IDisposable. The list
            ' is then emptied so that no later pass reaches the disposed instances.
            If m_Extensions IsNot Nothing Then
                For Each extension In m_Extensions.OfType(Of IDisposable)()
                    extension.Dispose()
                Next
                m_Extensions.Clear()
            End If

            ' Every property and action this instance pushed into the shared ObjectActionManager
            ' is removed, so that another platform can register its own for the same types.
            For Each plist In m_RegisteredObjectProperties
                For Each prop In plist.Value
                    ObjectActionManager.UnregisterObjectProperty(plist.Key, prop)
                Next
            Next
            m_RegisteredObjectProperties.Clear()

            For Each alist In m_RegisteredObjectActions
                For Each act In alist.Value
                    ObjectActionManager.UnregisterObjectAction(alist.Key, act)
                Next
            Next
            m_RegisteredObjectActions.Clear()

            ' Unregister from the events of the project manager
            RemoveHandler Application.ProjectConflictResolving, AddressOf OnProjectConflictResolving
            RemoveHandler Application.ProjectChanged, AddressOf OnProjectChanged
            If Application.DevicePlatform IsNot Nothing Then
                RemoveHandler Application.DevicePlatform.Debugger.DebugPointUpdateReceived, AddressOf OnDebugPointReceived
            End If

            ' Passes the current ProjectManager, which is the one the constructor and
            ' OnProjectChanged attached to. Both helpers return at once when it is Nothing.
            DeattachShapeEvents(m_Application.ProjectManager)
            DeattachProjectEvents(m_Application.ProjectManager)

            UnregisterAllPlatformTools()

            ' Unregister all registered tools from the Link To tool before disposing of the ObjectTreeDisplayer
            UnregisterAllLinkToMenuTools()

            ' The tree displayer is disposed only after the Link To tools are removed, as the
            ' existing comment requires.
            If m_ResourcesTreeDisplayer IsNot Nothing Then
                m_ResourcesTreeDisplayer.Dispose()
            End If

            InternalDispose()

            ' A TrendLogView closing here raises FormClosed, and OnLiveLogWindowClosed then edits
            ' m_TrendLogWindows but not this list, so enumerating the list stays valid. Any error
            ' while closing a form is swallowed so that the remaining forms are still handled.
            For Each frm In ActivitedForms
                Try
                    frm.Close()
                    frm.Dispose()
                Catch ex As Exception

                End Try
            Next

            ActivitedForms.Clear()

            ' Finalization is suppressed and the flag is set only after all cleanup completes, so
            ' an exception thrown earlier leaves the instance not marked as disposed.
            GC.SuppressFinalize(Me)
            m_IsDisposed = True
        End Sub

#End Region

#Region "Custom object methods registration"

        ''' <summary>
        ''' Must be called once after construction. The three Create* methods are overridable, so
        ''' derived platforms can add to or replace the defaults and then call this base version.
        ''' </summary>
        Public Overridable Sub Initialize()
            CreateObjectProperties()
            CreateObjectActions()
            CreateShapeManagementMethods()

            ' The priority argument (1, 2, 12, 13, 14, 15) decides where each tool is placed in
            ' the LinkTo popup, because RegisterLinkToMenuTool inserts a tool before the first
            ' existing tool with an equal or higher priority.
            RegisterLinkToMenuTool("MonitorOutput", "Monitor", True, 1, LinkToMenuDisplayMode.DisplayOnOutput, Shape.GetBlockImage("Monitor"), New LinkToMenuToolClickedCallback(AddressOf OnMonitorOutput))
            RegisterLinkToMenuTool("InternalConstantNumeric", "Internal Constant", False, 2, LinkToMenuDisplayMode.DisplayOnInput, Shape.GetBlockImage("InternalConstantNumeric"), New LinkToMenuToolClickedCallback(AddressOf OnInternalConstant))

            RegisterLinkToMenuTool("ExportedInput", "Exported Input", True, 12, LinkToMenuDisplayMode.DisplayOnInput, Shape.GetBlockImage("ExportedInputPort"), New LinkToMenuToolClickedCallback(AddressOf OnExportedInput))
            RegisterLinkToMenuTool("ExportedOutput", "Exported Output", True, 13, LinkToMenuDisplayMode.DisplayOnOutput, Shape.GetBlockImage("ExportedOutputPort"), New LinkToMenuToolClickedCallback(AddressOf OnExportedOutput))

            RegisterLinkToMenuTool("ReferenceTarget", "Reference Target", True, 14, LinkToMenuDisplayMode.DisplayOnInput, Shape.GetBlockImage("ReferenceTarget"), New LinkToMenuToolClickedCallback(AddressOf OnReferenceTarget))
            RegisterLinkToMenuTool("ReferenceHub", "Reference Hub", True, 15, LinkToMenuDisplayMode.DisplayOnOutput, Shape.GetBlockImage("ReferenceHub"), New LinkToMenuToolClickedCallback(AddressOf OnReferenceHub))

        End Sub

        ''' <summary>
        ''' Each ShapePropertyInfo is given a getter, a setter, a description, a category and an
        ''' optional query callback. RegisterObjectProperty then records it locally and publishes it
        ''' to ObjectActionManager.
        ''' </summary>
        Protected Overridable Sub CreateObjectProperties()
            ' Text shape
            m_TextShapeTextProperty = New ShapePropertyInfo("Text", GetType(String), AddressOf OnGetTextShapeText, AddressOf OnSetTextShapeText, "The text to display.", "Design", Nothing)
            ' The TextEditor set here is reused by OnEditText, so replacing it with another editor
            ' type makes the TryCast there return Nothing.
            m_TextShapeTextProperty.Editor = New TextEditor()
            m_TextShapeTextProperty.Converter = New ClickToEditTypeConverter()
            RegisterObjectProperty(GetType(TextShape), m_TextShapeTextProperty)

            'Project
            Dim ObjPropertyCustomEnum As New ShapePropertyInfo("Enumerations", GetType(CustomEnumerations.EnumerationCollection), AddressOf OnGetCustomEnumCollection, AddressOf OnSetCustomEnumCollection, "Configures enumerations for the entire project.", "Design", Nothing)
            ObjPropertyCustomEnum.Editor = New CustomEnumEditor(Application)
            ObjPropertyCustomEnum.Converter = New ClickToEditTypeConverter()
            RegisterObjectProperty(GetType(Project), ObjPropertyCustomEnum)

            ' Resources
            Dim resourceIndexProperty As ObjectPropertyInfo
            ' The query callback OnQueryLimitedResourceIndex decides per object whether the Number
            ' property applies. The two attributes added below mark a change as requiring
            ' compilation and ask the grid to refresh every property.
            resourceIndexProperty = New ShapePropertyInfo("Number", GetType(Integer), AddressOf OnGetLimitedResourceIndex, AddressOf OnSetLimitedResourceIndex, "The resource number to use.", "Design", AddressOf OnQueryLimitedResourceIndex)
            resourceIndexProperty.Converter = New LimitedResourceTypeConverter()
            resourceIndexProperty.Editor = New LimitedResourceEditor(Application)
            resourceIndexProperty.Attributes.Add(New CompilationTriggerAttribute)
            resourceIndexProperty.Attributes.Add(New RefreshPropertiesAttribute(RefreshProperties.All))
            RegisterObjectProperty(GetType(ILimitedResource), resourceIndexProperty)

            'Document size
            Dim docSizeProperty As ObjectPropertyInfo
            ' Page size applies to any IDrawingDocument. OnQueryDrawingDocumentPageSize limits it
            ' to documents that report UserCustomizable.
            docSizeProperty = New ShapePropertyInfo("PageSize", GetType(Size), AddressOf OnGetDrawingDocumentPageSize, AddressOf OnSetDrawingDocumentPageSize, UI_Strings.DrawingDocumentInfo_PageSize_DescriptionAttribute, UI_Strings.General_CategoryAttribute_Layout, AddressOf OnQueryDrawingDocumentPageSize)
            docSizeProperty.Editor = New Documents.PageSizeEditor(Application)
            docSizeProperty.Converter = New Documents.PageSizeTypeConverter
            RegisterObjectProperty(GetType(IDrawingDocument), docSizeProperty)

            'Persist
            Dim objectPersistentProperty As ObjectPropertyInfo
            ' The default is False. OnQuerySupportsPersistence decides per object whether the
            ' property is offered.
            objectPersistentProperty = New ShapePropertyInfo("Persist", GetType(Boolean), AddressOf OnGetPersistence, AddressOf OnSetPersistence, "Whether the object state is persistent.", "Design", AddressOf OnQuerySupportsPersistence)
            objectPersistentProperty.Attributes.Add(New CompilationTriggerAttribute)
            objectPersistentProperty.Attributes.Add(New RefreshPropertiesAttribute(RefreshProperties.All))
            objectPersistentProperty.DefaultValue = False
            RegisterObjectProperty(GetType(IPersistentValue), objectPersistentProperty)

        End Sub

        ''' <summary>
        ''' Unlike RegisterObjectAction, the type is stored and published exactly as given, with no
        ''' surrogate resolution. Registering the same property twice stores it twice.
        ''' </summary>
        Protected Sub RegisterObjectProperty(ByVal objectType As Type, ByVal prop As ObjectPropertyInfo)

            If Not m_RegisteredObjectProperties.ContainsKey(objectType) Then
                m_RegisteredObjectProperties.Add(objectType, New List(Of ObjectPropertyInfo))
            End If
            m_RegisteredObjectProperties(objectType).Add(prop)

            ObjectActionManager.RegisterObjectProperty(objectType, prop)

        End Sub

        Protected Sub UnregisterObjectProperty(ByVal objectType As Type, ByVal prop As ObjectPropertyInfo)
            ' The property is removed from ObjectActionManager only if this instance registered
            ' it, so a property owned by other code is left untouched.
            If m_RegisteredObjectProperties.ContainsKey(objectType) AndAlso m_RegisteredObjectProperties(objectType).Contains(prop) Then
                m_RegisteredObjectProperties(objectType).Remove(prop)
                ObjectActionManager.UnregisterObjectProperty(objectType, prop)
            End If
        End Sub

        ''' <summary>
        ''' Does nothing when no tree displayer was assigned. Otherwise the request is passed on to
        ''' it unchanged.
        ''' </summary>
        Public Sub ShowContextMenuOnRecentUnitList(container As Braretix.Shared.Properties.ObjectProperty, screenLocation As Point)
            If ResourcesTreeDisplayer Is Nothing Then
                Return
            End If
            ResourcesTreeDisplayer.ShowContextMenuOnRecentUnitList(container, screenLocation)

        End Sub

        ''' <summary>
        ''' The integer argument of each ShapeActionInfo appears to order the actions. One action
        ''' instance may be registered for several types, as "Find All References" and "Transform To
        ''' Direct Link(s)" are.
        ''' </summary>
        Protected Overridable Sub CreateObjectActions()
            'Text shape
            Dim act As ObjectActionInfo = New ShapeActionInfo("Edit Text...", Nothing, AddressOf OnEditText)
            RegisterObjectAction(GetType(TextShape), act)

            'Composite block content
            act = New ShapeActionInfo("View Content...", Nothing, AddressOf OnViewCompositeContent, "", 2, AddressOf OnQueryViewCompositeContent)
            RegisterObjectAction(GetType(CompositeBlock), act)

            'Configure ports
            act = New ShapeActionInfo("Configure Ports...", Nothing, AddressOf OnConfigurePorts, "", 1, AddressOf OnQueryValidConfigurePorts)
            RegisterObjectAction(GetType(Block), act)

            'Live trend log
            act = New ShapeActionInfo("View Live Trend Log...", Nothing, AddressOf OnViewLiveTrendLog, "", 10, AddressOf OnQueryLiveTrendLog)
            RegisterObjectAction(GetType(LiveTrendLog), act)

            'Configure common parameters
            act = New ShapeActionInfo("Copy From...", Nothing, AddressOf OnCopyLimitedResource, String.Empty, 3, AddressOf OnQueryCopyLimitedResource)
            RegisterObjectAction(GetType(ILimitedResource), act)

            'Incoming tag
            act = New ShapeActionInfo("Go To Source", Nothing, AddressOf OnGotoOutgoingTag, String.Empty, 100)
            RegisterObjectAction(GetType(IncomingTag), act)

            'Find resource and references
            act = New ShapeActionInfo("Find All References", Nothing, AddressOf OnFindObjectReferences, String.Empty, 4, AddressOf OnQueryFindAllReferences)
            RegisterObjectAction(GetType(ILimitedResource), act)
            RegisterObjectAction(GetType(OutgoingTag), act)

            'Transform multiple links to single ones
            act = New ShapeActionInfo("Transform To Direct Link(s)", Nothing, AddressOf OnTransformConnections, String.Empty, 0, AddressOf OnQueryTransformConnections)
            RegisterObjectAction(GetType(IncomingTag), act)
            RegisterObjectAction(GetType(OutgoingTag), act)
        End Sub

        ''' <summary>
        ''' The type is first mapped through Platform.ResolveInheritedTypeSurrogate for the current
        ''' device platform, and the resolved type becomes the key both locally and in
        ''' ObjectActionManager. UnregisterObjectAction resolves the same way, so both keys match.
        ''' </summary>
        Public Sub RegisterObjectAction(ByVal objectType As Type, ByVal action As ObjectActionInfo)

            objectType = Platform.ResolveInheritedTypeSurrogate(Application.DevicePlatform, objectType)

            If Not m_RegisteredObjectActions.ContainsKey(objectType) Then
                m_RegisteredObjectActions.Add(objectType, New List(Of ObjectActionInfo))
            End If
            m_RegisteredObjectActions(objectType).Add(action)

            ObjectActionManager.RegisterObjectAction(objectType, action)
        End Sub

        ''' <summary>
        ''' A convenience overload that registers the same action instance under each type in turn.
        ''' An empty array registers nothing.
        ''' </summary>
        Public Sub RegisterObjectAction(ByVal objectTypes As Type(), ByVal action As ObjectActionInfo)
            For Each objectType As Type In objectTypes
                RegisterObjectAction(objectType, action)
            Next

        End Sub

        Protected Sub UnregisterObjectAction(ByVal objectType As Type, ByVal action As ObjectActionInfo)

            objectType = Platform.ResolveInheritedTypeSurrogate(Application.DevicePlatform, objectType)

            ' The action is removed only when this instance holds it under the resolved type,
            ' which prevents removing a registration made elsewhere.
            If m_RegisteredObjectActions.ContainsKey(objectType) AndAlso m_RegisteredObjectActions(objectType).Contains(action) Then
                m_RegisteredObjectActions(objectType).Remove(action)
                ObjectActionManager.UnregisterObjectAction(objectType, action)
            End If
        End Sub

        Protected Overridable Sub CreateShapeManagementMethods()
            'Checks if required blocks of our application can be add
            RegisterCancellableShapeManagementHandler(CancellableShapeManagementEventType.ShapeAdding, GetType(Shape), AddressOf OnVerifyShapeRequirements)
            ' Rejects a ForLoopIndex that is being added outside a ForLoop document. See
            ' OnAddingForLoopIndex.
            RegisterCancellableShapeManagementHandler(CancellableShapeManagementEventType.ShapeAdding, GetType(ForLoopIndex), AddressOf OnAddingForLoopIndex)

            ' Closes the trend log window that belongs to a LiveTrendLog block when the block
            ' leaves the project.
            RegisterShapeManagementHandler(ShapeManagementEventType.ShapeRemoved, GetType(LiveTrendLog), AddressOf OnLiveTrendLogBlockRemoved)

            ' Registered on CompositeBlock. The handler itself narrows the work to three concrete
            ' subtypes.
            RegisterShapeManagementHandler(ShapeManagementEventType.ShapeAdded, GetType(CompositeBlock), AddressOf OnCompositeBlockAdded)
        End Sub

        Private Function OnGetTextShapeText(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
            ' The getter and setter pairs below cast obj without checking, so each relies on being
            ' registered only for the type it casts to.
            Return DirectCast(obj, TextShape).Text
        End Function

        Private Sub OnSetTextShapeText(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
            DirectCast(obj, TextShape).Text = CStr(value)
        End Sub

        Private Function OnGetLimitedResourceIndex(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
            Return DirectCast(obj, ILimitedResource).Index
        End Function

        Private Sub OnSetLimitedResourceIndex(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
            ' A Nothing value is ignored and leaves the index as it was, instead of being
            ' converted to 0.
            If value IsNot Nothing Then
                DirectCast(obj, ILimitedResource).Index = CInt(value)
            End If
        End Sub

        ''' <summary>
        ''' Returns True when the number is worth offering. Example: a resource type whose
        ''' DefaultResourceModeAttribute mode includes AutoIncrement gives True, and one with no
        ''' such flag but a device maximum of 4 also gives True. A type without the flag and a
        ''' maximum of 1 gives False.
        ''' </summary>
        Protected Overridable Function OnQueryLimitedResourceIndex(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Boolean
            If Not TypeOf obj Is ILimitedResource Then
                Return False
            End If

            Dim blockType As Type
            blockType = DirectCast(obj, ILimitedResource).ResourceType

            Dim isAutoIncrement = False

            ' Only the first DefaultResourceModeAttribute declared directly on the type is read,
            ' since inherit is False. The flag is tested by masking with And and comparing the
            ' result to AutoIncrement.
            If blockType.IsDefined(GetType(DefaultResourceModeAttribute), False) Then
                isAutoIncrement = (DirectCast(blockType.GetCustomAttributes(GetType(DefaultResourceModeAttribute), False)(0), DefaultResourceModeAttribute).Mode And ResourceOptionFlag.AutoIncrement) = ResourceOptionFlag.AutoIncrement
            End If

            ' This line needs a device platform, because DevicePlatform is dereferenced without a
            ' null check.
            Return isAutoIncrement OrElse
                Application.DevicePlatform.GetMaximumNumberOfResource(blockType) > 1
        End Function

        Private Function OnGetDrawingDocumentPageSize(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
            Return DirectCast(obj, IDrawingDocument).PageSize
        End Function

        Private Sub OnSetDrawingDocumentPageSize(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
            Dim doc = DirectCast(obj, IDrawingDocument)
            ' Nothing becomes an empty 0 by 0 size, because a Size cannot hold Nothing.
            doc.PageSize = If(value Is Nothing, New Size(0, 0), DirectCast(value, Size))
        End Sub

        Protected Overridable Function OnQueryDrawingDocumentPageSize(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Boolean
            Return DirectCast(obj, IDrawingDocument).UserCustomizable
        End Function


        Private Function OnGetPersistence(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
            Return DirectCast(obj, IPersistentValue).Persist
        End Function

        Private Sub OnSetPersistence(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
            DirectCast(obj, IPersistentValue).Persist = CBool(value)
        End Sub

        ''' <summary>
        ''' Offers Persist for any IPersistentValue when there is no device platform. With a
        ''' platform, an object whose Persist is already True keeps the property so it can be turned
        ''' off, and otherwise the answer depends on whether the platform supports
        ''' PersistentValueResource.
        ''' </summary>
        Protected Overridable Function OnQuerySupportsPersistence(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Boolean
            If Not TypeOf obj Is IPersistentValue Then
                Return False
            End If

            If Application.DevicePlatform Is Nothing Then
                Return True
            Else
                ' This is a just workaround:
                ' Pass: if Persist is false, then is not used
                ' Or if Persist is True and the Platform allow the Resource PersistentValue
                If DirectCast(obj, IPersistentValue).Persist Then Return True
                Return Application.DevicePlatform.IsResourceSupported(GetType(PersistentValueResource))
            End If

        End Function

        Private Function OnGetCustomEnumCollection(ByVal prop As ObjectPropertyInfo, ByVal obj As Object) As Object
            Return DirectCast(obj, Project).CustomEnumerations
        End Function

        Private Sub OnSetCustomEnumCollection(ByVal prop As ObjectPropertyInfo, ByVal obj As Object, ByVal value As Object)
        End Sub

        ''' <summary>
        ''' The new text is assigned before the comparison, and an undo command is added to the
        ''' shape's document only when the text really changed, with both old and new values in it.
        ''' </summary>
        Protected Overridable Sub OnEditText(ByVal action As ObjectActionInfo, ByVal obj As Object)
            Dim oldText = DirectCast(obj, TextShape).Text
            Dim newText As String = (TryCast(m_TextShapeTextProperty.Editor, TextEditor)).EditValue(DirectCast(obj, TextShape))
            DirectCast(obj, TextShape).Text = newText

            If oldText = newText Then
                Return
            End If

            DirectCast(obj, TextShape).Document.AddCommand(New Commands.ChangeShapeProperty(New Model.PropertyChangedEventArgs(obj, "Text", oldText, newText)))
        End Sub

        ''' <summary>
        ''' Any Block may have its ports configured except the two tag block types. A non-Block
        ''' object is refused.
        ''' </summary>
        Protected Overridable Function OnQueryValidConfigurePorts(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            Dim blk = TryCast(obj, Block)

            If blk Is Nothing Then
                Return False
            ElseIf TypeOf blk Is OutgoingTag Then
                Return False
            ElseIf TypeOf blk Is IncomingTag Then
                Return False
            Else
                Return True
            End If

        End Function

        Protected Overridable Sub OnConfigurePorts(ByVal action As ObjectActionInfo, ByVal obj As Object)

            ' The dialog works on the active document and is disposed right after the modal call
            ' returns, whatever result it gives.
            Dim dlg As New PortsConfiguration()
            dlg.Application = Application
            dlg.Document = Application.ProjectManager.ActiveDocument
            dlg.Block = DirectCast(obj, Block)
            dlg.ShowDialog()
            dlg.Dispose()
        End Sub
        Protected Overridable Function OnQueryViewCompositeContent(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            Return DirectCast(obj, CompositeBlock).CanExposeInternalView
        End Function

        Protected Overridable Sub OnViewCompositeContent(ByVal action As ObjectActionInfo, ByVal obj As Object)
            ' The composite block is itself a document, so activating it opens its internal view.
            ' OnQueryViewCompositeContent first checks CanExposeInternalView.
            Application.ProjectManager.ActivateDocument(obj)
        End Sub

        Protected Overridable Function OnQueryLiveTrendLog(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            ' The trend log window shows live values, so the action is offered only while
            ' debugging is active.
            Return Application.DebugActive
        End Function

        Protected Overridable Sub OnViewLiveTrendLog(ByVal action As ObjectActionInfo, ByVal obj As Object)

            Dim block = DirectCast(obj, LiveTrendLog)
            Dim trendLog As TrendLogView
            ' An existing window for this block is shown again instead of opening a second one. A
            ' new window is owned by the main form and added to ActivitedForms so that Dispose
            ' will close it.
            If m_TrendLogWindows.ContainsKey(block) Then
                trendLog = m_TrendLogWindows(block)
            Else
                trendLog = New TrendLogView()
                trendLog.Application = Application
                trendLog.LiveTrendLogBlock = block
                trendLog.Tag = block
                trendLog.Owner = Application.MainForm
                AddHandler trendLog.FormClosed, AddressOf OnLiveLogWindowClosed
                m_TrendLogWindows.Add(block, trendLog)
                ActivitedForms.Add(trendLog)
            End If
            trendLog.Show()
            trendLog.BringToFront()
        End Sub

        Private Sub OnLiveLogWindowClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
            Dim trendLog = DirectCast(sender, TrendLogView)
            ' The handler is detached and the map entry removed through the Tag set in
            ' OnViewLiveTrendLog, so the next View action opens a fresh window. The form stays in
            ' ActivitedForms.
            RemoveHandler trendLog.FormClosed, AddressOf OnLiveLogWindowClosed
            m_TrendLogWindows.Remove(DirectCast(trendLog.Tag, LiveTrendLog))
            trendLog.Tag = Nothing
        End Sub

        Private Sub OnLiveTrendLogBlockRemoved(ByVal sender As Object, ByVal e As ShapeEventArgs)
            ' Close raises FormClosed, and OnLiveLogWindowClosed then removes the map entry, so no
            ' removal is needed here.
            If m_TrendLogWindows.ContainsKey(DirectCast(e.Shape, LiveTrendLog)) Then
                m_TrendLogWindows(DirectCast(e.Shape, LiveTrendLog)).Close()
            End If
        End Sub

        Private Sub OnCompositeBlockAdded(ByVal sender As Object, ByVal e As ShapeEventArgs)
            ' Only these three composite kinds receive a page setup. Other CompositeBlock
            ' subclasses that reach this handler are ignored.
            If TypeOf e.Shape Is SimpleCompositeBlock OrElse _
               TypeOf e.Shape Is SimpleConditionalBlock OrElse _
               TypeOf e.Shape Is ForLoop Then

                ' The copy is skipped for blocks that came from deserialization, so a loaded block
                ' keeps its saved page setup. A newly created block inherits the page setup of the
                ' document it was placed in.
                If e.Shape.Document Is Nothing = False AndAlso e.Shape.Deserialized = False Then
                    DirectCast(e.Shape, CompositeBlock).PageSetup.CopyFrom(e.Shape.Document.PageSetup)
                End If
            End If
        End Sub

        Private Sub OnCopyLimitedResource(ByVal action As ObjectActionInfo, ByVal obj As Object)
            Dim deviceResource As ConfigurableResource
            Dim selectedResource As ConfigurableResource

            Dim limitedResource As ILimitedResource = TryCast(obj, ILimitedResource)
            If limitedResource IsNot Nothing Then

                ' The block's own resource is hidden from the selector, so it cannot be chosen as
                ' the source of the copy.
                deviceResource = DirectCast(limitedResource.IndexProperty.Resource, ConfigurableResource)
                Using dlg = New LimitedResourceSelector
                    dlg.Text = UI_Strings.NeuronChipUIPlatform_OnCopyLimitedResource_FormText
                    dlg.InstructionsText = UI_Strings.NeuronChipUIPlatform_OnCopyLimitedResource_InstructionsText
                    dlg.ResourceType = limitedResource.ResourceType
                    dlg.Application = Application
                    dlg.ResourcesToHide.Add(deviceResource)
                    dlg.ShowDialog()
                    If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
                        selectedResource = dlg.SelectedResource
                        If selectedResource IsNot Nothing AndAlso deviceResource IsNot Nothing Then
                            Try
                                Cursor.Current = Cursors.WaitCursor

                                ' When CopyTo is allowed it overwrites the target, including its
                                ' name, so the current name is saved first and restored
                                ' afterwards. The target is then saved, pushed to the device
                                ' without waiting, and the block's format is copied from the
                                ' source.
                                If selectedResource.CanCopyTo(deviceResource) Then
                                    Dim currentName = deviceResource.Name
                                    selectedResource.CopyTo(deviceResource)
                                    deviceResource.Name = currentName
                                    deviceResource.Save()
                                    deviceResource.ConfigureDeviceAsync(Application.DevicePlatform)
                                    ' Needed for formats
                                    selectedResource.CopyBlockFormat(DirectCast(obj, Block))
                                Else
                                    MessageBox.Show("The configuration of the selected object cannot be copied from the selected resource since they are not compatible.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End If
                            Catch ex As InvalidConfigurationException
                                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Catch ex As Exception
                                MessageBox.Show(String.Format(UI_Strings.General_ConfigurationErrorOccured, vbCrLf & ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Finally
                                Cursor.Current = Cursors.Default
                            End Try
                        End If
                    End If
                End Using
            End If

        End Sub

        Protected Overridable Function OnQueryCopyLimitedResource(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            ' Offered only when the block's index already points at a resource, which
            ' OnCopyLimitedResource uses as the copy target.
            Return TypeOf obj Is ILimitedResource AndAlso DirectCast(obj, ILimitedResource).IndexProperty.Resource IsNot Nothing
        End Function

        Private Sub OnTransformConnections(ByVal action As ObjectActionInfo, ByVal obj As Object)

            Try
                ' The tag manager validates the object first. Any exception aborts the action with
                ' a message naming it, and nothing is transformed.
                Application.ProjectManager.Project.TagManager.ValidateObjectsOperation(New Object() {obj})
            Catch ex As Exception
                MessageBox.Show(String.Format("The action '{0}' aborted: error was: {1}", action.Text, ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try

            Application.ProjectManager.Project.TagManager.OnTransformObjectstoLinks(action, New Object() {obj})

        End Sub


        Protected Overridable Function OnQueryTransformConnections(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            ' Changing connections is blocked while a debug session is active.
            Return Not Application.DebugActive
        End Function

        Protected Overridable Function OnQueryFindAllReferences(ByVal action As ObjectActionInfo, ByVal obj As Object) As Boolean
            ' And binds tighter than OrElse, so this reads as: an OutgoingTag, or an
            ' ILimitedResource whose index already resolves to a resource.
            Return TypeOf obj Is OutgoingTag OrElse
                    TypeOf obj Is ILimitedResource AndAlso DirectCast(obj, ILimitedResource).IndexProperty.Resource IsNot Nothing

        End Function
        Private Sub OnFindObjectReferences(ByVal action As ObjectActionInfo, ByVal obj As Object)
            ' The OutgoingTag test comes first, so an object that is both kinds is searched as a
            ' tag.
            If TypeOf obj Is OutgoingTag Then
                Application.SearchResultsPane.FindOutgoingTagReferences(DirectCast(obj, OutgoingTag))
            ElseIf TypeOf obj Is ILimitedResource Then
                Application.SearchResultsPane.FindLimitedResourceBlockReferences(DirectCast(obj, ILimitedResource).IndexProperty.Resource)
            End If
        End Sub

        Private Sub OnGotoOutgoingTag(ByVal action As ObjectActionInfo, ByVal obj As Object)
            Dim incomingTag = DirectCast(obj, IncomingTag)
            ' GetOutgoingTag returns Nothing when no matching source is found. The branches below
            ' handle that case.
            Dim outgoingTag = incomingTag.GetOutgoingTag

            'We didn't find the outgoing tag: show a selection dialog
            If outgoingTag Is Nothing Then

                'If the TagName is empty, give a try to the selection form
                If String.IsNullOrEmpty(incomingTag.TagName) Then

                    ' With no tag name set, the user picks one of the candidate names. After OK
                    ' the name is stored on the incoming tag and the lookup runs again.
                    Using dlg = New OutgoingTagSelection()
                        dlg.TagNames = NameTagTypeConverter.GetOutgoingTagNames(incomingTag)
                        dlg.ShowDialog()
                        If dlg.DialogResult = DialogResult.OK Then
                            incomingTag.TagName = CStr(dlg.cbOutgoingTags.SelectedItem)
                            outgoingTag = incomingTag.GetOutgoingTag
                        End If
                    End Using

                Else 'The TagName is not empty, but something happened: send an alert
                    MessageBox.Show(String.Format(UI_Strings.NeuronChipUIPlatform_OnGotoOutgoingTag_TagNameNotFound, incomingTag.TagName), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            End If

            ' Navigation happens only when a source tag is known, either found directly or found
            ' after the selection dialog. The True argument appears to let the controller be
            ' created when the document is not yet open.
            If outgoingTag Is Nothing = False Then
                Dim doc = DirectCast(Application.ProjectManager.GetDocumentControllerFromDocument(outgoingTag.Document, True), DrawingDocumentController)
                If doc IsNot Nothing Then
                    doc.Activate()
                    doc.EnsureGraphicalObjectVisible(outgoingTag, True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The four shape event handlers pass the shape's runtime type, so handlers registered for
        ''' that type and for each of its base types are reached.
        ''' </summary>
        Protected Overridable Sub OnShapeAdding(ByVal sender As Object, ByVal e As CancelShapeEventArgs)
            CallCancellableShapeManagementMethods(CancellableShapeManagementEventType.ShapeAdding, e.Shape.GetType(), sender, e)
        End Sub

        Protected Overridable Sub OnShapeAdded(ByVal sender As Object, ByVal e As ShapeEventArgs)
            CallShapeManagementMethods(ShapeManagementEventType.ShapeAdded, e.Shape.GetType(), sender, e)
        End Sub

        Protected Overridable Sub OnShapeRemoving(ByVal sender As Object, ByVal e As CancelShapeEventArgs)
            CallCancellableShapeManagementMethods(CancellableShapeManagementEventType.ShapeRemoving, e.Shape.GetType(), sender, e)
        End Sub

        Protected Overridable Sub OnShapeRemoved(ByVal sender As Object, ByVal e As ShapeEventArgs)
            CallShapeManagementMethods(ShapeManagementEventType.ShapeRemoved, e.Shape.GetType(), sender, e)
        End Sub

        ''' <summary>
        ''' Creates the inner dictionary and list on first use. The shape type is resolved through
        ''' the platform surrogate before it is used as the key. Adding the same handler twice makes
        ''' it run twice.
        ''' </summary>
        Protected Sub RegisterCancellableShapeManagementHandler(ByVal eventType As CancellableShapeManagementEventType, ByVal shapeType As Type, ByVal handler As CancellableShapeManagementCallback)
            Dim methods As Dictionary(Of Type, List(Of CancellableShapeManagementCallback))
            If m_CancellableShapeManagementMethods.ContainsKey(eventType) = False Then
                methods = New Dictionary(Of Type, List(Of CancellableShapeManagementCallback))
                m_CancellableShapeManagementMethods.Add(eventType, methods)
            Else
                methods = m_CancellableShapeManagementMethods(eventType)
            End If

            shapeType = Platform.ResolveInheritedTypeSurrogate(Application.DevicePlatform, shapeType)

            Dim callbacks As List(Of CancellableShapeManagementCallback)
            If methods.ContainsKey(shapeType) = False Then
                callbacks = New List(Of CancellableShapeManagementCallback)
                methods.Add(shapeType, callbacks)
            Else
                callbacks = methods(shapeType)
            End If
            callbacks.Add(handler)
        End Sub

        ''' <summary>
        ''' Same structure as the cancellable registration. Here the surrogate resolution happens
        ''' before the event dictionary lookup, which gives the same keys.
        ''' </summary>
        Protected Sub RegisterShapeManagementHandler(ByVal eventType As ShapeManagementEventType, ByVal shapeType As Type, ByVal handler As ShapeManagementCallback)
            shapeType = Platform.ResolveInheritedTypeSurrogate(Application.DevicePlatform, shapeType)

            Dim methods As Dictionary(Of Type, List(Of ShapeManagementCallback))
            If m_ShapeManagementMethods.ContainsKey(eventType) = False Then
                methods = New Dictionary(Of Type, List(Of ShapeManagementCallback))
                m_ShapeManagementMethods.Add(eventType, methods)
            Else
                methods = m_ShapeManagementMethods(eventType)
            End If

            Dim callbacks As List(Of ShapeManagementCallback)
            If methods.ContainsKey(shapeType) = False Then
                callbacks = New List(Of ShapeManagementCallback)
                methods.Add(shapeType, callbacks)
            Else
                callbacks = methods(shapeType)
            End If
            callbacks.Add(handler)
        End Sub

        ''' <summary>
        ''' Runs the handlers for the exact type, then recurses into each base type until Object is
        ''' passed. Example: adding a ForLoopIndex runs its own handlers first and the Shape
        ''' handlers later. The recursion does not stop when a handler sets e.Cancel, so later
        ''' handlers should check it. Interfaces are not searched here.
        ''' </summary>
        Private Sub CallCancellableShapeManagementMethods(ByVal eventType As CancellableShapeManagementEventType, ByVal shapeType As Type, ByVal sender As Object, ByVal e As CancelShapeEventArgs)

            Dim shapeFound = True
            Dim methods As Dictionary(Of Type, List(Of CancellableShapeManagementCallback)) = Nothing
            If m_CancellableShapeManagementMethods.ContainsKey(eventType) = False Then
                shapeFound = False
            Else
                methods = m_CancellableShapeManagementMethods(eventType)
            End If

            Dim callbacks As List(Of CancellableShapeManagementCallback) = Nothing
            If shapeFound AndAlso methods.ContainsKey(shapeType) = False Then
                shapeFound = False
            ElseIf shapeFound Then
                callbacks = methods(shapeType)
            End If

            If shapeFound Then
                For Each callback In callbacks
                    callback(sender, e)
                Next
            End If

            If shapeType.BaseType IsNot Nothing Then
                CallCancellableShapeManagementMethods(eventType, shapeType.BaseType, sender, e)
            End If

        End Sub
        ''' <summary>
        ''' Collects all matching callbacks first and invokes them afterwards. Callbacks are taken
        ''' from the type itself, from every interface it reports, and then from each base type in
        ''' turn, so a derived type's handlers run before those of its bases.
        ''' </summary>
        Private Sub CallShapeManagementMethods(ByVal eventType As ShapeManagementEventType, ByVal shapeType As Type, ByVal sender As Object, ByVal e As ShapeEventArgs)

            Dim methods As Dictionary(Of Type, List(Of ShapeManagementCallback))

            Dim currentShapeType As Type = shapeType
            Dim callbacks As New List(Of ShapeManagementCallback)

            If Me.m_ShapeManagementMethods.ContainsKey(eventType) Then
                methods = Me.m_ShapeManagementMethods(eventType)
                ' collect the event handlers from the type and all base types
                While currentShapeType IsNot Nothing
                    If methods.ContainsKey(currentShapeType) Then
                        callbacks.AddRange(methods(currentShapeType))
                    End If
                    For Each interfaceType In currentShapeType.GetInterfaces
                        If methods.ContainsKey(interfaceType) Then
                            callbacks.AddRange(methods(interfaceType))
                        End If
                    Next
                    currentShapeType = currentShapeType.BaseType
                End While
                For Each callback In callbacks
                    callback.Invoke(sender, e)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Left empty so that derived platforms have nothing to undo, while the Shape-level
        ''' registration still shows where such checks belong.
        ''' </summary>
        Private Sub OnVerifyShapeRequirements(ByVal sender As Object, ByVal e As CancelShapeEventArgs)
            'No requirements specifically needed from this platform.
        End Sub
        Private Sub OnAddingForLoopIndex(ByVal sender As Object, ByVal e As CancelShapeEventArgs)
            ' e.Document is the document receiving the shape. Cancelling stops the add, and the
            ' message explains why to the user.
            If TypeOf e.Document IsNot ForLoop Then
                MessageBox.Show("The Loop Info block can only be used inside a For Loop block.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Cancel = True
            End If
        End Sub

        Protected Overridable Sub OnProjectConflictResolving(ByVal sender As Object, ByVal e As ProjectConflictResolvingEventArgs)

        End Sub

        ''' <summary>
        ''' The old project's handlers are removed before the new ones are added, so shape and batch
        ''' events are never delivered twice and the old project does not keep this platform alive.
        ''' </summary>
        Protected Overridable Sub OnProjectChanged(ByVal sender As Object, ByVal e As Documents.ProjectChangedEventArgs)
            DeattachShapeEvents(e.OldProject)
            AttachToShapeEvents()

            DeattachProjectEvents(e.OldProject)
            AttachToProjectEvents()
        End Sub

        Private Sub AttachToShapeEvents()
            ' Returns early without a project manager, and then nothing is attached until the next
            ' project change.
            If m_Application.ProjectManager Is Nothing Then Exit Sub
            AddHandler m_Application.ProjectManager.Project.ShapeAdding, AddressOf OnShapeAdding
            AddHandler m_Application.ProjectManager.Project.ShapeAdded, AddressOf OnShapeAdded
            AddHandler m_Application.ProjectManager.Project.ShapeRemoving, AddressOf OnShapeRemoving
            AddHandler m_Application.ProjectManager.Project.ShapeRemoved, AddressOf OnShapeRemoved
        End Sub

        Private Sub DeattachShapeEvents(ByVal ofProject As ProjectManager)
            If ofProject Is Nothing Then Exit Sub
            RemoveHandler ofProject.Project.ShapeAdding, AddressOf OnShapeAdding
            RemoveHandler ofProject.Project.ShapeAdded, AddressOf OnShapeAdded
            RemoveHandler ofProject.Project.ShapeRemoving, AddressOf OnShapeRemoving
            RemoveHandler ofProject.Project.ShapeRemoved, AddressOf OnShapeRemoved
        End Sub

        Private Sub AttachToProjectEvents()
            If m_Application.ProjectManager Is Nothing Then Exit Sub
            AddHandler m_Application.ProjectManager.ProjectBatchUpdateStarted, AddressOf OnProjectBatchUpdateStarted
            AddHandler m_Application.ProjectManager.ProjectBatchUpdateFinished, AddressOf OnProjectBatchUpdateFinished
        End Sub

        Private Sub DeattachProjectEvents(ByVal projectManager As ProjectManager)
            If projectManager Is Nothing Then Return
            RemoveHandler projectManager.ProjectBatchUpdateStarted, AddressOf OnProjectBatchUpdateStarted
            RemoveHandler projectManager.ProjectBatchUpdateFinished, AddressOf OnProjectBatchUpdateFinished
        End Sub

        ''' <summary>
        ''' Sorting is turned off on every resource grid while a batch update runs and turned back
        ''' on in OnProjectBatchUpdateFinished, so the grids do not re-sort after each single
        ''' change.
        ''' </summary>
        Protected Overridable Sub OnProjectBatchUpdateStarted(ByVal sender As Object, ByVal e As System.EventArgs)
            For Each viewer In Application.ResourcesViewer.ResourceViewers
                If TypeOf viewer Is ResourceViewGrid Then
                    Dim grid = DirectCast(viewer, ResourceViewGrid)
                    grid.SortEnabled = False
                End If
            Next
        End Sub

        Protected Overridable Sub OnProjectBatchUpdateFinished(ByVal sender As Object, ByVal e As System.EventArgs)
            For Each viewer In Application.ResourcesViewer.ResourceViewers
                If TypeOf viewer Is ResourceViewGrid Then
                    Dim grid = DirectCast(viewer, ResourceViewGrid)
                    grid.SortEnabled = True
                End If
            Next
        End Sub

#End Region

#Region "Utilities"

        Private Function IsDevicePlatformSupportsShape(ByVal shape As Shape) As Boolean
            If Application.DevicePlatform Is Nothing Then
                Return False
            Else
                Return Application.DevicePlatform.IsShapeSupported(shape)
            End If
        End Function

#End Region

#Region "Common formats"

        ''' <summary>
        ''' A new list is built on each call, so a caller or an override may add or remove types
        ''' without affecting other callers.
        ''' </summary>
        Public Overridable Function GetFormatEditorTypes() As List(Of Type)
            Return New List(Of Type) From
                {
                    GetType(Formats.NumericValueFormat),
                    GetType(Formats.BooleanFormat),
                    GetType(Formats.CustomEnumerationFormat),
                    GetType(Formats.EngineeringUnitsFormat),
                    GetType(Formats.TextFormat),
                    GetType(Formats.DrfFormat)
                }
        End Function

#End Region

        '///////////////////////////////////
        '//////Resources  edition / selection
#Region "Resources  edition / selection"
        ''' <summary>
        ''' Passes the usage info straight to the resources viewer, which selects it. Derived
        ''' platforms may override this to show it in another way.
        ''' </summary>
        Public Overridable Sub ShowResource(ByVal resource As ResourceUsageInfo)
            Application.ResourcesViewer.SelectResource(resource)
        End Sub

        'Select all
        Public Overridable Sub ShowResourceConfiguration()
            ' An empty array stands for no specific selection. The array overload does nothing in
            ' this class and is meant to be overridden.
            ShowResourceConfiguration(New AdvancedConfigurableResource() {})
        End Sub
        Public Overridable Sub ShowResourceConfiguration(ByVal ParamArray selectedResources As Model.Configuration.AdvancedConfigurableResource())
        End Sub
        ''' <summary>
        ''' Display the resource passed in parameter with the object tree. The object tree will show others resource correspond to the "resourceGroupType" pass in parameter.
        ''' </summary>
        ''' <param name="resourceGroupType">The resource group</param>
        Public Overridable Sub ShowResourceConfiguration(ByVal resourceGroupType As Type)
        End Sub
#End Region
        '///////////////////////////////////
        '//////Platform tools
#Region "Platform tools"

        ''' <summary>
        ''' The base implementation only lets each platform extension add its tools. Overrides can
        ''' add their own tools before or after calling this.
        ''' </summary>
        Protected Overridable Sub CreatePlatformTools()
            For Each extension In GetPlatformExtensions()
                extension.CreatePlatformTools()
            Next
        End Sub

        Public Sub RegisterPlatformTool(toolInfo As MenuToolInfo, destinationTab As String, destinationGroup As String, image As Image)
            ' A tool with the same key is replaced, so registering a key twice keeps only the
            ' newest tool. The tab and the group are created on demand from their names, and the
            ' image is applied only to a group created here.
            toolInfo.Tool.SharedProps.ShowInCustomizer = False
            If Application.ToolBars.Tools.Exists(toolInfo.Tool.Key) Then
                Application.ToolBars.Tools.Remove(Application.ToolBars.Tools(toolInfo.Tool.Key))
            End If
            Application.ToolBars.Tools.Add(toolInfo.Tool)

            Dim tab As RibbonTab
            If Application.ToolBars.Ribbon.Tabs.Exists(destinationTab) = False Then
                tab = New RibbonTab(destinationTab, destinationTab)
                Application.ToolBars.Ribbon.Tabs.Add(tab)
            Else
                tab = Application.ToolBars.Ribbon.Tabs(destinationTab)
            End If

            Dim group As RibbonGroup
            If tab.Groups.Exists(destinationGroup) = False Then
                group = New RibbonGroup(destinationGroup, destinationGroup)
                group.Settings.CollapsedAppearance.Image = image
                tab.Groups.Add(group)
            Else
                group = tab.Groups(destinationGroup)
            End If

            group.Tools.AddTool(toolInfo.Tool.Key)
            m_PlatformMenuTools.Add(toolInfo)

        End Sub

        ''' <summary>
        ''' Uses the same image for the button and for a newly created group.
        ''' </summary>
        Public Function RegisterPlatformTool(toolKey As String, caption As String, destinationTab As String, destinationGroup As String, firstInGroup As Boolean, image As Image, callback As ToolClickEventHandler) As MenuToolInfo
            Return RegisterPlatformTool(toolKey, caption, destinationTab, destinationGroup, firstInGroup, image, image, callback)
        End Function

        Public Function RegisterPlatformTool(toolKey As String, caption As String, destinationTab As String, destinationGroup As String, firstInGroup As Boolean, image As Image, groupImage As Image, callback As ToolClickEventHandler) As MenuToolInfo
            Dim tool As New ButtonTool(toolKey)
            tool.SharedProps.Caption = caption
            tool.SharedProps.AppearancesLarge.Appearance.Image = image
            tool.SharedProps.AppearancesSmall.Appearance.Image = image
            Dim toolInfo As New MenuToolInfo(tool, callback)
            RegisterPlatformTool(toolInfo, destinationTab, destinationGroup, groupImage)
            ' ToolInstances(0) exists only after the earlier call has added the tool to a ribbon
            ' group, so this order is required. Example: an image 32 pixels wide gives a large
            ' ribbon button, and one 16 pixels wide gives a normal one.
            tool.SharedProps.ToolInstances(0).InstanceProps.IsFirstInGroup = firstInGroup
            If image.Width > 16 Then
                tool.SharedProps.ToolInstances(0).InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Large
            Else
                tool.SharedProps.ToolInstances(0).InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Normal
            End If
            ' The click handler is attached here and removed in UnregisterPlatformTool through the
            ' callback stored in the MenuToolInfo.
            AddHandler tool.ToolClick, callback
            Return toolInfo
        End Function

        ''' <summary>
        ''' Extensions remove their own tools first. The loop runs backwards because
        ''' UnregisterPlatformTool removes each entry from m_PlatformMenuTools. Tabs and groups left
        ''' empty are pruned at the end.
        ''' </summary>
        Protected Overridable Sub UnregisterAllPlatformTools()
            For Each extension In GetPlatformExtensions()
                extension.UnregisterAllPlatformTools()
            Next
            For i = m_PlatformMenuTools.Count - 1 To 0 Step -1
                UnregisterPlatformTool(m_PlatformMenuTools(i))
            Next
            CleanupUnusedRibbonTabs(Application.ToolBars.Ribbon)
        End Sub

        Public Sub UnregisterPlatformTool(toolInfo As MenuToolInfo)
            ' Detaching the click handler before removing the tool keeps the callback from holding
            ' on to this platform through the tool.
            RemoveHandler toolInfo.Tool.ToolClick, toolInfo.Callback
            Application.ToolBars.Tools.Remove(toolInfo.Tool)
            If m_PlatformMenuTools.Contains(toolInfo) Then
                m_PlatformMenuTools.Remove(toolInfo)
            End If
        End Sub

        ''' <summary>
        ''' Gives the extensions a chance to refresh every registered tool, for example its enabled
        ''' state, through the overridable UpdatePlatformTool.
        ''' </summary>
        Public Sub UpdatePlatformTools()
            For Each toolInfo As MenuToolInfo In m_PlatformMenuTools
                UpdatePlatformTool(toolInfo)
            Next
        End Sub

        Protected Overridable Sub UpdatePlatformTool(toolInfo As MenuToolInfo)
            For Each extension In GetPlatformExtensions()
                extension.UpdatePlatformTool(toolInfo)
            Next
        End Sub

        ''' <summary>
        ''' Empty tabs are collected first and removed afterwards, since removing them inside the
        ''' For Each would change the collection being enumerated. Groups are pruned first, so a tab
        ''' that loses its last group is also removed.
        ''' </summary>
        Protected Overridable Sub CleanupUnusedRibbonTabs(ribbon As Ribbon)
            Dim emptyTabs As New List(Of RibbonTab)
            Dim tab As RibbonTab
            For Each tab In ribbon.Tabs
                CleanupUnusedRibbonTabGroups(tab)
                If tab.Groups.Count = 0 Then
                    emptyTabs.Add(tab)
                End If
            Next
            For Each tab In emptyTabs
                ribbon.Tabs.Remove(tab)
            Next
        End Sub

        ''' <summary>
        ''' Same collect-then-remove pattern, applied to groups that have no tools left.
        ''' </summary>
        Protected Overridable Sub CleanupUnusedRibbonTabGroups(tab As RibbonTab)
            Dim emptyGroups As New List(Of RibbonGroup)
            Dim group As RibbonGroup
            For Each group In tab.Groups
                If group.Tools.Count = 0 Then
                    emptyGroups.Add(group)
                End If
            Next
            For Each group In emptyGroups
                tab.Groups.Remove(group)
            Next
        End Sub

#End Region

#Region "Link to Menu"
        ''' <summary>
        ''' Every tool already in the "LinkTo" popup must carry a LinkToMenuToolInfo in
        ''' SharedProps.Tag, because the insertion loop reads its Priority from there. This method
        ''' stores that Tag on the new tool before adding it.
        ''' </summary>
        Protected Sub RegisterLinkToMenuTool(toolInfo As LinkToMenuToolInfo)
            toolInfo.Tool.SharedProps.ShowInCustomizer = False
            If Application.ToolBars.Tools.Exists(toolInfo.Tool.Key) Then
                Application.ToolBars.Tools.Remove(Application.ToolBars.Tools(toolInfo.Tool.Key))
            End If
            toolInfo.Tool.SharedProps.Tag = toolInfo
            Application.ToolBars.Tools.Add(toolInfo.Tool)
            Dim toolAdded As Boolean = False

            ' Inserts before the first existing tool whose priority is equal or higher, which
            ' keeps the popup sorted in ascending order. Example: with priorities 1, 12 and 14
            ' present, a new 13 goes in at position 2, and a new 20 is appended at the end by the
            ' fallback below.
            If DirectCast(Application.ToolBars.Tools("LinkTo"), PopupMenuTool).Tools.Count > 0 Then
                For x = 0 To DirectCast(Application.ToolBars.Tools("LinkTo"), PopupMenuTool).Tools.Count - 1
                    If DirectCast(DirectCast(Application.ToolBars.Tools("LinkTo"), PopupMenuTool).Tools(x).SharedProps.Tag, LinkToMenuToolInfo).Priority >= toolInfo.Priority Then
                        DirectCast(Application.ToolBars.Tools("LinkTo"), PopupMenuTool).Tools.InsertTool(x, toolInfo.Tool.Key)
                        toolAdded = True
                        Exit For
                    End If
                Next
                If toolAdded = False Then
                    DirectCast(Application.ToolBars.Tools("LinkTo"), PopupMenuTool).Tools.InsertTool(DirectCast(Application.ToolBars.Tools("LinkTo"), PopupMenuTool).Tools.Count(), toolInfo.Tool.Key)
                End If
            Else
                DirectCast(Application.ToolBars.Tools("LinkTo"), PopupMenuTool).Tools.AddTool(toolInfo.Tool.Key)
            End If
            m_LinkToMenuTools.Add(toolInfo)
        End Sub

        Protected Function RegisterLinkToMenuTool(toolKey As String, caption As String, firstInGroup As Boolean, priority As Integer, displayMode As LinkToMenuDisplayMode, image As Image, callback As LinkToMenuToolClickedCallback) As LinkToMenuToolInfo
            Dim tool As New ButtonTool(toolKey)
            tool.SharedProps.Caption = caption
            ' Only one appearance gets the image: images wider than 16 pixels go to the large
            ' appearance and the rest to the small one. Every tool is routed to the shared
            ' OnLinkToMenuClicked handler, which finds the right callback by key.
            If image.Width > 16 Then
                tool.SharedProps.AppearancesLarge.Appearance.Image = image
            Else
                tool.SharedProps.AppearancesSmall.Appearance.Image = image
            End If

            Dim toolInfo As New LinkToMenuToolInfo(tool, callback, displayMode, priority)
            RegisterLinkToMenuTool(toolInfo)
            ' As with ribbon tools, ToolInstances(0) exists only after the tool has been added to
            ' the LinkTo popup by RegisterLinkToMenuTool.
            tool.SharedProps.ToolInstances(0).InstanceProps.IsFirstInGroup = firstInGroup
            If image.Width > 16 Then
                tool.SharedProps.ToolInstances(0).InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Large
            Else
                tool.SharedProps.ToolInstances(0).InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Normal
            End If
            AddHandler tool.ToolClick, AddressOf OnLinkToMenuClicked
            Return toolInfo
        End Function

        Protected Sub UnregisterAllLinkToMenuTools()
            ' Runs backwards because UnregisterLinkToMenuTool removes the entry from
            ' m_LinkToMenuTools.
            For x = m_LinkToMenuTools.Count - 1 To 0 Step -1
                UnregisterLinkToMenuTool(m_LinkToMenuTools(x))
            Next
        End Sub

        Protected Sub UnregisterLinkToMenuTool(toolInfo As LinkToMenuToolInfo)
            RemoveHandler toolInfo.Tool.ToolClick, AddressOf OnLinkToMenuClicked
            Application.ToolBars.Tools.Remove(toolInfo.Tool)
            If m_LinkToMenuTools.Contains(toolInfo) Then
                m_LinkToMenuTools.Remove(toolInfo)
            End If
        End Sub

        ''' <summary>
        ''' Sets the visibility of each Link To tool for the port the menu is about to act on.
        ''' </summary>
        Public Sub RefreshLinkToMenuVisibility(selectedPort As IPort)
            For Each toolInfo In m_LinkToMenuTools
                toolInfo.Tool.SharedProps.Visible = IsLinkToMenuVisible(toolInfo, selectedPort)
            Next
        End Sub

        ''' <summary>
        ''' Decides from the tool's display mode, the selected port's kind and whether the active
        ''' document is a composite block. The active document and its Document must be set, because
        ''' both are read without null checks.
        ''' </summary>
        Protected Overridable Function IsLinkToMenuVisible(toolInfo As LinkToMenuToolInfo, selectedPort As IPort) As Boolean
            Select Case toolInfo.DisplayMode
                Case LinkToMenuDisplayMode.AlwaysDisplay
                    Return True
                Case LinkToMenuDisplayMode.DisplayOnInput
                    ' The "ExportedInput" key gets its own rules, since creating an exported input
                    ' only makes sense inside a composite block.
                    If toolInfo.Tool.Key = "ExportedInput" Then
                        If TypeOf selectedPort Is ExportedOutputPort Then
                            Return selectedPort.Block Is Application.ProjectManager.ActiveDocument.Document And TypeOf Application.ProjectManager.ActiveDocument.Document Is CompositeBlock And TypeOf selectedPort Is ExportedPort = False
                        ElseIf TypeOf selectedPort Is ExportedInputPort Then
                            Return selectedPort.Block IsNot Application.ProjectManager.ActiveDocument.Document And TypeOf Application.ProjectManager.ActiveDocument.Document Is CompositeBlock
                        Else
                            Return TypeOf Application.ProjectManager.ActiveDocument.Document Is CompositeBlock And TypeOf selectedPort Is IInputPort And TypeOf selectedPort Is ExportedPort = False
                        End If
                    Else
                        ' Other input-side tools: inside a composite, an exported output port
                        ' qualifies only when it belongs to the composite being edited, and an
                        ' exported input port only when it belongs to a nested block. Outside
                        ' composites, any input port that is not an exported output port
                        ' qualifies.
                        If TypeOf Application.ProjectManager.ActiveDocument.Document Is CompositeBlock Then
                            If TypeOf selectedPort Is ExportedOutputPort Then
                                Return selectedPort.Block Is Application.ProjectManager.ActiveDocument.Document
                            ElseIf TypeOf selectedPort Is ExportedInputPort Then
                                Return selectedPort.Block IsNot Application.ProjectManager.ActiveDocument.Document
                            Else
                                Return TypeOf selectedPort Is IInputPort And TypeOf selectedPort Is ExportedInputPort = False
                            End If
                        Else
                            Return TypeOf selectedPort Is IInputPort And TypeOf selectedPort Is ExportedOutputPort = False
                        End If
                    End If
                Case LinkToMenuDisplayMode.DisplayOnOutput
                    ' The "ExportedOutput" key mirrors the exported input rules with input and
                    ' output swapped.
                    If toolInfo.Tool.Key = "ExportedOutput" Then
                        If TypeOf selectedPort Is ExportedOutputPort Then
                            Return selectedPort.Block IsNot Application.ProjectManager.ActiveDocument.Document And TypeOf Application.ProjectManager.ActiveDocument.Document Is CompositeBlock
                        ElseIf TypeOf selectedPort Is ExportedInputPort Then
                            Return selectedPort.Block Is Application.ProjectManager.ActiveDocument.Document And TypeOf Application.ProjectManager.ActiveDocument.Document Is CompositeBlock And TypeOf selectedPort Is ExportedPort = False
                        Else
                            Return TypeOf Application.ProjectManager.ActiveDocument.Document Is CompositeBlock And TypeOf selectedPort Is IOutputPort And TypeOf selectedPort Is ExportedPort = False
                        End If
                    Else
                        ' Other output-side tools mirror the input-side rules: an exported output
                        ' port qualifies when it belongs to a nested block, and an exported input
                        ' port when it belongs to the composite being edited.
                        If TypeOf Application.ProjectManager.ActiveDocument.Document Is CompositeBlock Then
                            If TypeOf selectedPort Is ExportedOutputPort Then
                                Return selectedPort.Block IsNot Application.ProjectManager.ActiveDocument.Document
                            ElseIf TypeOf selectedPort Is ExportedInputPort Then
                                Return selectedPort.Block Is Application.ProjectManager.ActiveDocument.Document
                            Else
                                Return TypeOf selectedPort Is IOutputPort And TypeOf selectedPort Is ExportedOutputPort = False
                            End If
                        Else
                            Return TypeOf selectedPort Is IOutputPort And TypeOf selectedPort Is ExportedInputPort = False
                        End If
                    End If
                ' FirstLevelOnly tools show only on a top-level document, for an input port that
                ' is not an exported output port.
                Case LinkToMenuDisplayMode.FirstLevelOnly
                    Return Not TypeOf Application.ProjectManager.ActiveDocument.Document Is CompositeBlock AndAlso TypeOf selectedPort Is IInputPort AndAlso Not TypeOf selectedPort Is ExportedOutputPort
                Case Else
                    Return False
            End Select

        End Function

        Private Sub OnLinkToMenuClicked(sender As Object, e As ToolClickEventArgs)
            For Each toolInfo In m_LinkToMenuTools
                ' Keys are compared with Is, which compares string references. The port comes from
                ' the Tag of the LinkTo popup tool and must be an IPort or Nothing.
                If toolInfo.Tool.Key Is e.Tool.Key Then
                    toolInfo.Callback.Invoke(sender, New LinkToMenuToolClickedEventArgs(toolInfo, DirectCast(Application.ToolBars.Tools("LinkTo").SharedProps.Tag, IPort)))
                    Exit For
                End If
            Next
        End Sub

        Protected Overridable Sub OnMonitorOutput(sender As Object, e As LinkToMenuToolClickedEventArgs)
            ' Each Link To callback below assumes the active document is a
            ' DrawingDocumentController. The cast fails for any other controller.
            DirectCast(Application.ProjectManager.ActiveDocument, DrawingDocumentController).LinkPortToBlock(e.SelectedPort, GetType(Monitor))
        End Sub

        Protected Overridable Sub OnReferenceHub(sender As Object, e As LinkToMenuToolClickedEventArgs)
            DirectCast(Application.ProjectManager.ActiveDocument, DrawingDocumentController).LinkPortToBlock(e.SelectedPort, GetType(OutgoingTag))
        End Sub

        Protected Overridable Sub OnReferenceTarget(sender As Object, e As LinkToMenuToolClickedEventArgs)
            DirectCast(Application.ProjectManager.ActiveDocument, DrawingDocumentController).LinkPortToBlock(e.SelectedPort, GetType(IncomingTag))
        End Sub

        Protected Overridable Sub OnExportedInput(sender As Object, e As LinkToMenuToolClickedEventArgs)
            ' The selected port is cast to IInputPort or IOutputPort, which matches the input or
            ' output display modes used when these tools were registered.
            DirectCast(Application.ProjectManager.ActiveDocument, DrawingDocumentController).CreateExportedInput(DirectCast(e.SelectedPort, IInputPort))
        End Sub

        Protected Overridable Sub OnExportedOutput(sender As Object, e As LinkToMenuToolClickedEventArgs)
            DirectCast(Application.ProjectManager.ActiveDocument, DrawingDocumentController).CreateExportedOutput(DirectCast(e.SelectedPort, IOutputPort))
        End Sub

        Protected Overridable Sub OnInternalConstant(sender As Object, e As LinkToMenuToolClickedEventArgs)
            DirectCast(Application.ProjectManager.ActiveDocument, DrawingDocumentController).LinkPortToBlock(e.SelectedPort, GetType(InternalConstantNumeric))
        End Sub

#End Region

#Region "LimitedResouce editor"

        ''' <summary>
        ''' Returns Nothing in this class. A platform that has a dedicated editor for a resource
        ''' type overrides this.
        ''' </summary>
        Public Overridable Function GetLimitedResourceEditor(resourceType As Type) As ILimitedResourceEditor
            Return Nothing
        End Function

#End Region

        ''' <summary>
        ''' Does nothing when no project manager exists. If no controller is found for the document,
        ''' nothing is shown either.
        ''' </summary>
        Private Sub OnDebugPointReceived(ByVal sender As Object, ByVal e As DebugPointReceivedEventArgs)
            If Application.ProjectManager Is Nothing Then Exit Sub

            Dim docController As DrawingDocumentController
            ' An exported input port's value is shown inside the composite block that owns it, so
            ' that block is used as the document. Any other port's value is shown in the document
            ' that contains the port's block.
            If TypeOf e.Output Is ExportedInputPort Then
                Dim block = DirectCast(e.Output, IPort).Block
                docController = Application.ProjectManager.GetDocumentControllerFromDocument(block)
            Else
                Dim containerDocument = DirectCast(e.Output, IPort).Block.Document
                docController = Application.ProjectManager.GetDocumentControllerFromDocument(containerDocument)
            End If
            ' Values coming from InternalConstant blocks are not drawn, so their display does not
            ' change during debugging.
            If docController IsNot Nothing AndAlso Not TypeOf DirectCast(e.Output, IPort).Block Is InternalConstant Then
                docController.UpdateOutputValue(e.Output, e.NumericValue)
            End If
        End Sub

        ''' <summary>
        ''' An empty hook that derived platforms override to adjust a form before it is shown.
        ''' </summary>
        Public Overridable Sub SetupFormFeatures(form As Form)

        End Sub

        ''' <summary>
        ''' Returns an empty list when the shape type is not registered for creation with options or
        ''' when the dialog is cancelled. The dialog shows 1-based numbers: it offers one more than
        ''' the index returned by GetFirstResourceIndex, and its maximum is the device's limit for
        ''' that resource type.
        ''' </summary>
        Public Overridable Function AcquireShapesWithOptions(ByVal shape As Shape) As List(Of Shape)
            If IsShapeTypeSupportedForCreationWithOptions(shape) Then
                Dim resourceManager As Model.Configuration.ResourceManager = Application.ProjectManager.Project.ResourceManager

                Dim resourceType As Type = CType(shape, ILimitedResource).ResourceType
                Dim currentFirstAvailableindex = resourceManager.GetFirstResourceIndex(resourceType, False, -1)

                Using dlg = New AddResourcesOptions()
                    dlg.QuantityToAdd = 1
                    dlg.Text = "Add Blocks"
                    dlg.StartNumber = currentFirstAvailableindex + 1
                    dlg.MaxStartNumber = resourceManager.Project.DevicePlatform.GetMaximumNumberOfResource(resourceType)

                    If dlg.ShowDialog() = DialogResult.OK Then
                        ' The 1-based start number from the dialog is passed as is. GetShapes
                        ' turns it back into 0-based indices.
                        Return GetShapes(dlg.StartNumber, dlg.QuantityToAdd, shape)
                    End If
                End Using
            End If

            Return New List(Of Shape)
        End Function

        ''' <summary>
        ''' Creates quantity clones numbered from startnumber - 1. Example: startnumber 5 and
        ''' quantity 3 loop i over 4, 5 and 6, and each clone is placed one model height below the
        ''' previous one. A quantity of 0 or less returns an empty list.
        ''' </summary>
        Protected Function GetShapes(startnumber As Integer, quantity As Integer, model As Shape) As List(Of Shape)
            Dim list As New List(Of Shape)
            Dim location = model.Location

            For i As Integer = startnumber - 1 To startnumber + quantity - 2
                Dim newShape As Shape = model.Clone()
                CType(newShape, ILimitedResource).Index = i
                newShape.Location = location
                location.Y += model.Height
                list.Add(newShape)
            Next

            Return list
        End Function
        Public Function IsShapeTypeSupportedForCreationWithOptions(ByVal shape As Shape) As Boolean
            ' Matches the exact runtime type only, and returns False for Nothing.
            Return shape IsNot Nothing AndAlso m_SupportedShapeTypesForCreationWithOptions.Contains(shape.GetType)
        End Function

        ''' <summary>
        ''' Reads the block type from the ResourceBlockInfoAttribute on the surrogate-resolved
        ''' resource type, inherited attributes included. The block type is added only if it
        ''' implements ILimitedResource and is not already present, and True is returned only when
        ''' it is newly added.
        ''' </summary>
        Protected Function RegisterResourceAssociatedShapeTypeForCreatingShapeWithOptions(resourceType As Type) As Boolean

            resourceType = Platform.ResolveInheritedTypeSurrogate(Application.DevicePlatform, resourceType)
            If resourceType IsNot Nothing AndAlso resourceType.IsDefined(GetType(Model.Configuration.ResourceBlockInfoAttribute), True) Then
                Dim blockInfo As Model.Configuration.ResourceBlockInfoAttribute =
                    DirectCast(resourceType.GetCustomAttributes(GetType(Model.Configuration.ResourceBlockInfoAttribute), True)(0), Model.Configuration.ResourceBlockInfoAttribute)


                If Not m_SupportedShapeTypesForCreationWithOptions.Contains(blockInfo.BlockType) AndAlso
                       GetType(ILimitedResource).IsAssignableFrom(blockInfo.BlockType) Then
                    m_SupportedShapeTypesForCreationWithOptions.Add(blockInfo.BlockType)
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Applies only to devices whose platform supports templates. The user is asked to pick a
        ''' model whenever the number of non-default templates is anything other than one.
        ''' </summary>
        Public Shared Sub VerifyModelType(device As IDevice)
            If Model.Platforms.Common.DeviceTemplates.DeviceTemplateManager.DoesDevicePlatformsSupportsTemplate(device) Then
                Dim deviceModelTemplates = Model.Platforms.Common.DeviceTemplates.DeviceTemplateManager.GetDeviceModelTemplates(device)
                ' Example: zero or two non-default templates open the selector, and exactly one
                ' skips it and keeps the current template.
                If deviceModelTemplates.Where(Function(t) Not t.IsDefault).ToList().Count <> 1 Then
                    Using dlg = New Startup.DeviceModelTypeSelector()
                        dlg.SupportedDeviceModels.AddRange(Model.Platforms.Common.DeviceTemplates.DeviceTemplateManager.GetSupportedDeviceModels(device))
                        dlg.ShowDialog()

                        ' OK applies the chosen template and Cancel aborts platform setup with an
                        ' exception. Any other dialog result leaves the device unchanged.
                        If dlg.DialogResult = DialogResult.OK Then
                            Model.Platforms.Common.DeviceTemplates.DeviceTemplateManager.ChangeDeviceTemplate(device, dlg.SelectedTemplate)
                        ElseIf dlg.DialogResult = DialogResult.Cancel Then
                            Throw New PlatformInitializationException("Can not set platform: no model type is selected")
                        End If
                    End Using
                End If
            End If
        End Sub

    End Class

End Namespace
