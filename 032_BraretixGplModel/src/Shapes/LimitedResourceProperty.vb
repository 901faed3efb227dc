Imports System.Globalization
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Shapes

    ''' <summary>
    ''' Represents a property that must be linked to a resource instance of a given type in the platform.
    ''' This property type ensures that values cannot be out of the resource instance capacity as it is
    ''' validated against the target hardware. Furthermore, this property type manages resource instances
    ''' acquisition and release.
    ''' </summary>
    ''' <remarks>
    ''' Whenever possible, use this property type instead of the plain <see cref="IntegerProperty"/> type, as it
    ''' allows the automatic management of resource instances instead of managing them manually. Note that this 
    ''' property type should not be used with resource types that do not require unique instance assignment 
    ''' (e.g. modbus channels, which can be reused for exported ports).
    ''' </remarks>
    Public Class LimitedResourceProperty
        Inherits IntegerProperty

        ''' <summary> Name of the property holding a block's resource index. </summary>
        Public Const LimitedResourceIndexPropertyName As String = "Index"

        Private m_ResourceType As Type
        Private m_Enabled As Boolean
        Private m_MustBeUnique As Boolean
        Private m_LinkedPort As IOutputPort
        ''' <summary>
        ''' -1 means no resource instance is held. This is tracked apart from Value, which holds the
        ''' object index; the two can differ.
        ''' </summary>
        Private m_ResourceIndex As Integer = -1
        Private m_AutoAssign As Boolean = True
        Private m_AllowCustomBlockCopy As Boolean
        ''' <summary>
        ''' Set only by SetSerializedValue. The parameterless AcquireResource then does the deferred
        ''' acquisition once a project is reachable, and clears this flag.
        ''' </summary>
        Private m_NeedToAcquireResourceAfterDeserialization As Boolean
        Private m_DisableResourceManagement As Boolean

        Public Overrides ReadOnly Property CanBeSerialized As Boolean
            Get
                Return True
            End Get
        End Property

        Public Property Index() As Integer
            Get
                Return CInt(Value)
            End Get

            Set(ByVal Value As Integer)
                Me.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' The actual value stored in this property, which indicates the object index of the resource, which can be 
        ''' different from the resource instance index. <c>-1</c> if no resource instance (or object index) is assigned.
        ''' </summary>
        ''' <seealso cref="Resource"/>
        Public Overrides Property Value As Object
            Get
                ' While disabled, the property reports -1 whatever is stored underneath. Index and
                ' the serialized text see that -1 as well.
                If Me.Enabled Then
                    Return MyBase.Value
                Else
                    Return -1
                End If
            End Get

            Set(value As Object)
                ' With a document and managed owner, the value goes through acquisition: a held
                ' index is released if enabled, and -1 is stored if nothing can be acquired.
                ' Otherwise the raw value is stored after the platform check in IntegerProperty.
                If (Owner.Document IsNot Nothing AndAlso ResourceManagementEnabled) Then
                    AcquireResource(CInt(value), Me.Enabled, 0)
                Else
                    MyBase.Value = value
                End If
                SetLinkedPortProperties()
            End Set
        End Property

        Public ReadOnly Property ResourceType As Type
            Get
                Return m_ResourceType
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether resource management is enabled for the owner block. Blocks with this value set to <c>False</c>
        ''' are in a platform validation state that is unable to manage their resources (e.g. untyped virtual block).
        ''' </summary>
        Public ReadOnly Property ResourceManagementEnabled As Boolean
            Get
                Dim resourceManagementEnabledOwner = TryCast(Owner, ISelfResourceManageable)
                If resourceManagementEnabledOwner Is Nothing Then
                    Return False
                Else
                    Return resourceManagementEnabledOwner.ResourceManagementEnabled
                End If
            End Get
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_Enabled
            End Get

            Set(value As Boolean)
                ' Only a real change acts. Re-setting the same state would otherwise release and
                ' reacquire the resource.
                If value <> m_Enabled Then
                    m_Enabled = value
                    If Owner.Document IsNot Nothing AndAlso Owner.Document.Project IsNot Nothing Then
                        Try
                            ' Passes the previous state, so a held index is released only if the
                            ' property was enabled. When disabling, nothing new is acquired
                            ' because Enabled is already False.
                            AcquireResource(Not m_Enabled)
                            OnPropertyChanged(New PropertyChangedEventArgs(Me, Name, Not m_Enabled, m_Enabled))
                            SetLinkedPortProperties()
                        Catch ex As Exception
                            ' On failure the property is left disabled, not restored to its
                            ' previous state, and the exception propagates.
                            m_Enabled = False
                            Throw
                        End Try
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property MustBeUnique As Boolean
            Get
                Return m_MustBeUnique
            End Get
        End Property

        Public Property ResourceIndex() As Integer
            Get
                ' A property linked to another (a block's index inside a toolbox block) holds the resource that one holds.
                If m_ResourceIndex < 0 AndAlso TypeOf LinkSource Is LimitedResourceProperty Then Return DirectCast(LinkSource, LimitedResourceProperty).ResourceIndex
                Return m_ResourceIndex
            End Get

            Set(ByVal Value As Integer)
                m_ResourceIndex = Value
            End Set
        End Property

        Public ReadOnly Property Resource As ResourceUsageInfo
            Get
                If Owner.Document Is Nothing OrElse Owner.Document.Project Is Nothing Then
                    Return Nothing
                End If
                Return Owner.Project.ResourceManager.GetResourceInfo(Me.ResourceType, Me.ResourceIndex)
            End Get
        End Property

        ''' <summary>
        ''' The user the resource is held for: the block inside a toolbox block whose index is linked to this property and
        ''' whose content the resource drives (it stands for the resource, which takes its name), else the owner.
        ''' </summary>
        Friend ReadOnly Property ResourceUser As IResourceUser
            Get
                Dim inner = LinkedProperties.Select(Function(p) p.Owner).OfType(Of IResourceDrivenContent)().FirstOrDefault()
                Return If(TryCast(inner, IResourceUser), Owner)
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether a resource of the associated type should be acquired automatically at project load.
        ''' </summary>
        Public Property AutoAssign As Boolean
            Get
                Return m_AutoAssign
            End Get
            Set(value As Boolean)
                m_AutoAssign = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether this property should be copied (and, therefore, allow to be copied), including its
        ''' value (resource ID) even if the associated block is part of a non-user-customizable custom block.
        ''' This allows to protect some settings, such as resource ID indicated by this property, even though the
        ''' block is not user-customizable.
        ''' </summary>
        Public Property AllowCustomBlockCopy As Boolean
            Get
                Return m_AllowCustomBlockCopy
            End Get
            Set(value As Boolean)
                m_AllowCustomBlockCopy = value
            End Set
        End Property

        ''' <summary>
        ''' Indicates whether any resource management should be performed for this property.
        ''' </summary>
        Public Property DisableResourceManagement As Boolean
            Get
                Return m_DisableResourceManagement
            End Get
            Set(value As Boolean)
                m_DisableResourceManagement = value
            End Set
        End Property

        Public Sub New(name As String, resourceType As Type)
            Me.New(name, resourceType, True, False)
        End Sub

        Public Sub New(ByVal name As String, resourceType As Type, ByVal enabled As Boolean, ByVal mustBeUnique As Boolean)
            ' Starts at -1: no resource is assigned until acquisition runs.
            MyBase.New(name, -1)
            m_ResourceType = resourceType
            m_Enabled = enabled
            m_MustBeUnique = mustBeUnique
        End Sub

        ''' <exclude />
        <Obsolete("Do not use this constructor. Kept for compatibility with old toolboxes only.")>
        Public Sub New(name As String, resourceType As ResourceType)
            Me.New(name, resourceType, True, False)
        End Sub

        ''' <exclude />
        <Obsolete("Do not use this constructor. Kept for compatibility with old toolboxes only.")>
        Public Sub New(ByVal name As String, resourceType As ResourceType, ByVal enabled As Boolean, ByVal mustBeUnique As Boolean)
            MyBase.New(name, -1)
            m_ResourceType = LegacyResourceTypeManager.GetResourceTypeFromLegacyTypeNumber(resourceType)
            m_Enabled = enabled
            m_MustBeUnique = mustBeUnique
        End Sub

        Friend Overrides Function GetValueToSerialize() As String
            If Value Is Nothing Then
                Return String.Empty
            End If

            ' Format is "value|enabled|resourceIndex", e.g. value 3, enabled, resource index 5
            ' gives "3|1|5". A disabled property writes -1 as its value.
            Return CStr(Value) & "|" & Convert.ToInt32(Enabled) & "|" & m_ResourceIndex
        End Function

        Friend Overrides Sub SetSerializedValue(ByVal value As String)
            ' At least two fields are required: fewer throws IndexOutOfRangeException, and an
            ' empty string throws FormatException. The third field is optional; without it the
            ' resource index falls back to the object index, so "4|1" gives 4 and 4.
            Dim vals = value.Split("|"c)

            Dim val = Convert.ToInt32(vals(0), CultureInfo.InvariantCulture)
            ' Any nonzero number reads as enabled.
            m_Enabled = Convert.ToBoolean(CInt(vals(1)))

            Dim resourceIndex As Integer
            If vals.Length > 2 Then
                resourceIndex = Convert.ToInt32(vals(2), CultureInfo.InvariantCulture)
            Else
                resourceIndex = val
            End If

            ' Postpone creation of resources when properties are set after the deserialization (usually in SetContext).
            ' When the context is set, we can safely use the Project in the platform toolbox manager as it is now
            ' correctly linked to the device platform model.
            m_NeedToAcquireResourceAfterDeserialization = True
            ' Writes through the base so no acquisition happens yet; IntegerProperty still applies
            ' the platform check. The resource index is assigned after it.
            MyBase.Value = val
            m_ResourceIndex = resourceIndex
        End Sub

        Public Overrides Sub CopyTo(ByVal prop As ShapeProperty)
            Dim property2 = TryCast(prop, LimitedResourceProperty)

            If property2 IsNot Nothing Then
                ' Do not copy resource value (index) itself of exported property if we are copying into a non-user-customizable custom block.
                If Not property2.AllowCustomBlockCopy AndAlso TypeOf Owner Is CompositeBlock AndAlso DirectCast(Owner, CompositeBlock).UserCustomizable = False Then
                    Return
                End If


                ' Setting Enabled on the target may acquire or release a resource for the target.
                property2.Enabled = m_Enabled
                ' The raw index is copied only when both sides have resource management disabled.
                If m_DisableResourceManagement AndAlso property2.DisableResourceManagement Then
                    property2.Index = Me.Index
                    Return
                End If
                ' Unique resources never copy their index; the target keeps whatever it acquired.
                ' ResourceIndex is assigned first, and on a managed target setting Index then
                ' reacquires and overwrites it.
                If Not m_MustBeUnique Then
                    If Me.Index >= 0 AndAlso Me.ResourceIndex >= 0 Then
                        property2.ResourceIndex = Me.ResourceIndex
                        property2.Index = Me.Index
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Attempts to reacquire a resource index. This method is intended to be used when setting a block that
        ''' is already present in the project to a platform validation state in which resource properties are required.
        ''' </summary>
        Friend Sub AcquireResource()

            If m_DisableResourceManagement Then
                Return
            End If

            ' Deferred work runs once, and only after a project is reachable; until then the flag
            ' stays set. Without the flag this is a plain reacquire of the current Index.
            If m_NeedToAcquireResourceAfterDeserialization Then
                If Owner.Document IsNot Nothing AndAlso Owner.Document.Project IsNot Nothing Then
                    ' An object index was saved without a resource index. If that index is taken,
                    ' a fresh resource is created; otherwise the same index is requested, with the
                    ' search starting from it.
                    If ResourceIndex < 0 AndAlso Me.Index >= 0 Then
                        If Owner.Project.ResourceManager.IsResourceIndexUsed(Me.ResourceType, Me.Index) Then
                            'Do not use next available index because it has already been used. Create a new resource.
                            AcquireResource(-1, False, 0)
                        Else
                            AcquireResource(Me.Index, False, Me.Index)
                        End If
                    ElseIf Me.Index >= 0 Then
                        ' Both indexes were saved, so the saved resource index is registered
                        ' directly. The result of the call is not checked.
                        Owner.Document.Project.ResourceManager.AcquireResourceIndex(Me.ResourceType, Me.ResourceIndex, ResourceUser)
                    Else
                        ' With no index and AutoAssign off, the property stays without a resource.
                        If AutoAssign Then
                            Try
                                AcquireResource(Me.Index, Me.Enabled, 0)
                            Catch ex As NoMoreResourceAvailableException
                                Dim errorOccurred = True
                                ' A resource type marked AutoDisable turns running out of
                                ' resources into a logged warning and a disabled property. Any
                                ' other type rethrows.
                                If ex.ResourceType.IsDefined(GetType(DefaultResourceModeAttribute), True) Then
                                    Dim defaultMode = DirectCast(ex.ResourceType.GetCustomAttributes(GetType(DefaultResourceModeAttribute), True)(0), DefaultResourceModeAttribute) _
                                    .Mode
                                    If (defaultMode And ResourceMode.AutoDisable) = ResourceMode.AutoDisable Then
                                        ErrorManager.LogMessage("Unable to get a new instance of a resource. The error was: " & ex.Message, "Acquire Block Resource", MessageSeverity.Warning)
                                        Me.Enabled = False
                                        errorOccurred = False
                                    End If

                                End If

                                If errorOccurred Then
                                    Throw
                                End If
                            End Try
                        End If
                    End If
                    SetLinkedPortProperties()
                    m_NeedToAcquireResourceAfterDeserialization = False
                End If
            Else
                ' Not a post-load call: reacquire the current Index, releasing the held index
                ' first if enabled.
                AcquireResource(Me.Index, Me.Enabled, 0)
            End If
        End Sub

        Private Sub AcquireResource(ByVal currentlyEnabled As Boolean)
            AcquireResource(Me.Index, currentlyEnabled, 0)
        End Sub

        ''' <summary>
        ''' Acquires the resource index of the current type from the project resource manager pool of used 
        ''' resources. If the <paramref name="index"/> is <c>-1</c> a new resource index
        ''' is acquired from the project resources. Otherwise, tries to acquire the specified resource index.
        ''' </summary>
        ''' <param name="index">The resource index to acquire or <c>-1</c> to identify a new one.</param>
        ''' <param name="currentlyEnabled">Indicates whether this resource is already enabled and if the current index must be released.</param>
        Private Sub AcquireResource(ByVal index As Integer, ByVal currentlyEnabled As Boolean, startIndex As Integer)

            ' A no-op without a project or when management is disabled.
            If m_DisableResourceManagement _
            OrElse (Owner.Document Is Nothing OrElse Owner.Document.Project Is Nothing) Then
                Return
            End If

            If currentlyEnabled Then
                'Release current index of the resource.
                Owner.Document.Project.ResourceManager.ReleaseResourceIndex(Me.ResourceType, m_ResourceIndex, ResourceUser)
            End If

            ' Cleared before acquiring, so a failed or skipped acquisition never leaves an already
            ' released index here.
            m_ResourceIndex = -1
            Dim resourceInfo As ResourceUsageInfo = Nothing
            ' When disabled only the release happens; the stored value is kept, but the getter
            ' reports -1.
            If Me.Enabled Then
                ' Order: a negative index takes the next resource; a taken unique index takes the
                ' next; otherwise the exact index is claimed. If that fails, the next resource is
                ' created only on a platform where the type is static. With a dynamic type or no
                ' platform nothing is assigned.
                If index < 0 Then
                    resourceInfo = Owner.Document.Project.ResourceManager.CreateNextResource(Me.ResourceType, ResourceUser, String.Empty, False, index, startIndex)
                ElseIf MustBeUnique AndAlso Owner.Document.Project.ResourceManager.IsResourceIndexUsed(Me.ResourceType, index) Then
                    resourceInfo = Owner.Document.Project.ResourceManager.CreateNextResource(Me.ResourceType, ResourceUser, String.Empty, False, index)
                ElseIf Owner.Document.Project.ResourceManager.AcquireResourceIndex(Me.ResourceType, index, ResourceUser) Then
                    resourceInfo = Owner.Document.Project.ResourceManager.UsedResources.GetResourceInfo(Me.ResourceType, index, False)
                ElseIf Owner.Project.DevicePlatform IsNot Nothing AndAlso (Owner.Project.DevicePlatform.GetResourceMode(Me.ResourceType) And ResourceMode.Dynamic) = 0 Then ' Device platform is set and resource is static: create the next resource
                    resourceInfo = Owner.Document.Project.ResourceManager.CreateNextResource(Me.ResourceType, ResourceUser, String.Empty, False, index)
                End If

                If resourceInfo IsNot Nothing Then
                    m_ResourceIndex = resourceInfo.Index
                    ' Stores the index argument, not resourceInfo.Index; the object index and
                    ' resource index can differ.
                    MyBase.Value = index
                Else
                    'Exceptional case: we couldn't assign a resource index automatically because of limitation of the number of
                    'objects in a device profile that used to support this resource. In this case, just set value to -1.
                    MyBase.Value = -1
                End If

                SetLinkedPortProperties()
            End If
        End Sub

        ''' <summary>
        ''' Requires Owner.Document.Project and its DevicePlatform. Does nothing in
        ''' SingleIndexAndResource mode. Otherwise releases and reacquires with the old resource
        ''' index as the start index: held 5 means the search starts at 5.
        ''' </summary>
        Public Sub ReacquireFirstResourceIndex()
            If (Owner.Document.Project.DevicePlatform.GetResourceMode(Me.ResourceType) And ResourceMode.SingleIndexAndResource) = ResourceMode.SingleIndexAndResource Then
                Return
            End If
            'get the current resourceIndex
            Dim index As Integer = Me.ResourceIndex
            'release the current resource and index
            Me.ReleaseResource()
            'acquire new resource and index.  Do not use the current index, get the first available index
            Me.AcquireResource(Me.Index, Me.Enabled, index)
        End Sub

        Public Sub ReleaseResource()
            ' Nothing is held, so nothing to release.
            If m_DisableResourceManagement OrElse m_ResourceIndex < 0 Then
                Return
            End If

            If Owner.Project IsNot Nothing Then
                Owner.Document.Project.ResourceManager.ReleaseResourceIndex(Me.ResourceType, m_ResourceIndex, ResourceUser)
            End If
            m_ResourceIndex = -1
            MyBase.Value = -1
        End Sub

        ''' <summary>
        ''' Enables the resource property and acquire the specified resource index in a single operation.
        ''' Doing so avoids that the value of the index is lost when the property is enabled and try to automatically
        ''' acquire a resource index, setting a value of <c>-1</c>.
        ''' </summary>
        ''' <param name="index">The index to acquire.</param>
        Public Sub EnableAndAcquireIndex(index As Integer)
            ' Captured before enabling, so while disabled this is -1. The event then carries -1
            ' and the acquired index.
            Dim currentVal = Value
            ' Sets the field directly: going through Enabled would acquire automatically and lose
            ' the requested index. False is passed so nothing is released.
            m_Enabled = True
            AcquireResource(index, False, 0)
            OnPropertyChanged(New PropertyChangedEventArgs(Me, Name, currentVal, Value))
        End Sub

        ''' <summary>
        ''' Sets a port to "link" its Persist property to the Enabled property of this one. 
        ''' </summary>
        Friend Sub LinkToPortForPersistence(ByVal port As IOutputPort)
            m_LinkedPort = port
        End Sub

        ''' <summary>
        ''' Called after every change to Enabled or Index, so the linked port's Persist and
        ''' PersistentValueIndex track them.
        ''' </summary>
        Private Sub SetLinkedPortProperties()
            If m_LinkedPort IsNot Nothing Then
                m_LinkedPort.Persist = Me.Enabled
                m_LinkedPort.PersistentValueIndex = Me.Index
            End If
        End Sub

        Friend Overrides Sub SetOwner(ByVal owner As Shape)
            MyBase.SetOwner(owner)
        End Sub
    End Class
End Namespace
