' Keeps a per-resource registry of named bindings and creates, configures or removes the matching
' Binding objects in a shared list. Registering only records a name, a Binding subtype and an
' optional setup action; no binding exists until SetupBindings or SetupBinding runs. The list
' lives on the IP2BindingManagementResource obtained through the owning resource's manager, and
' lookups filter it by this resource as owner and by name. When that management resource cannot be
' obtained, reads return empty results and changes do nothing. An optional predicate decides, per
' name, whether a binding should exist at all.
Imports Braretix.Shared.Collections

Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions

Namespace Configuration.IP2

    ''' <summary>
    ''' Use this class to manage a resource's bindings, in the context of Green Pipe Platform.
    ''' </summary>
    Public Class IP2ResourceBindingManager

        Private Class BindingRegistrationInfo

            Public ReadOnly Property Name As String

            Public ReadOnly Property BindingType As Type

            Public ReadOnly Property SetupMethod As Action(Of Binding)

            Public Sub New(name As String, bindingType As Type, setupMethod As Action(Of Binding))
                Me._Name = name
                Me._BindingType = bindingType
                Me._SetupMethod = setupMethod
            End Sub

        End Class

        Private m_Resource As IIP2Resource

        ''' <summary>
        ''' Keyed by binding name. Registering a name that already exists replaces its entry.
        ''' </summary>
        Private m_BindingInfo As New Dictionary(Of String, BindingRegistrationInfo)

        ' This is a predicate checking if the bindings are effective or not.
        ' The string given to the predicate is the binding name.
        ' A null predicate means "always true".
        Private m_EffectiveBindingPredicate As Predicate(Of String)

        Public ReadOnly Property Resource As IIP2Resource
            Get
                Return Me.m_Resource
            End Get
        End Property

        Public Property EffectiveBindingPredicate As Predicate(Of String)
            Get
                Return Me.m_EffectiveBindingPredicate
            End Get
            Set(value As Predicate(Of String))
                Me.m_EffectiveBindingPredicate = value
            End Set
        End Property

        ''' <summary>
        ''' Only IBindingOwner is checked here. GetBindingManagementResource later casts the
        ''' resource to AdvancedConfigurableResource and throws InvalidCastException if it is not
        ''' one.
        ''' </summary>
        Public Sub New(resource As IIP2Resource)
            If Not TypeOf resource Is IBindingOwner Then
                Throw New ArgumentException(String.Format("{0} does not implement {1}", resource.[GetType]().FullName, NameOf(IBindingOwner)), "resource")
            End If

            Me.m_Resource = resource
        End Sub

        ' Use that method in the constructor of your resources (or in the registerBindings methods when reinstantiating resources) to declare
        ' the bindings it provides.
        Public Sub RegisterBinding(name As String, bindingType As Type, setupMethod As Action(Of Binding))
            ' Checking the type at registration guarantees that the DirectCast to Binding in
            ' CreateBinding receives an instance of a Binding subtype.
            If Not GetType(Binding).IsAssignableFrom(bindingType) Then
                Throw New ArgumentException(String.Format("Must inherit from {0}", NameOf(Binding)), NameOf(bindingType))
            End If

            Dim info = New BindingRegistrationInfo(name, bindingType, setupMethod)
            Me.m_BindingInfo(info.Name) = info
        End Sub

        Public Sub UnregisterBinding(name As String)
            ' Removes the live binding as well as its registration, so a later SetupBindings will
            ' not recreate it.
            RemoveBinding(name)
            Me.m_BindingInfo.Remove(name)
        End Sub

        Public Sub UnregisterBindings()
            ' ClearBindings removes every binding this resource owns in the shared list, including
            ' any whose name was never registered here.
            ClearBindings()
            Me.m_BindingInfo.Clear()
        End Sub

        Private Function CreateBinding(name As String) As Binding
            Dim info As BindingRegistrationInfo = Nothing
            If Not Me.m_BindingInfo.TryGetValue(name, info) Then
                Throw New InvalidOperationException(String.Format("{0} is not a supported binding", name))
            End If

            Dim bindingManagementResource = GetBindingManagementResource()

            ' Without a management resource there is nowhere to store a binding, so nothing is
            ' created and Nothing is returned.
            If (bindingManagementResource Is Nothing) Then
                Return Nothing
            End If

            ' Check if the binding was already created.
            Dim binding As Binding = GetBinding(name)

            ' An existing binding is returned as it is, without rerunning its setup action.
            ' SetupBinding(name) is what reapplies setup to existing bindings.
            If binding IsNot Nothing Then
                Return binding
            End If

            ' The binding type needs a constructor taking (resource, name), or
            ' Activator.CreateInstance throws. The binding is added to the shared list before its
            ' setup action runs, so the action sees it already in place.
            Dim newBinding As Binding = DirectCast(Activator.CreateInstance(info.BindingType, New Object() {Me.Resource, name}), Binding)
            DirectCast(bindingManagementResource.Bindings.Value, PowerList(Of Binding)).Add(newBinding)

            SetupBinding(newBinding)

            Return newBinding
        End Function

        Private Function RemoveBinding(name As String) As Boolean

            Dim bindingManagementResource = GetBindingManagementResource()

            If (bindingManagementResource Is Nothing) Then
                Return False
            End If

            Dim binding = GetBinding(name)

            Return DirectCast(bindingManagementResource.Bindings.Value, PowerList(Of Binding)).Remove(binding)
        End Function

        Private Sub ClearBindings()
            Dim bindingManagementResource = GetBindingManagementResource()

            If (bindingManagementResource Is Nothing) Then
                Exit Sub
            End If

            Dim bindings = bindingManagementResource.Bindings.Value.GetBindings(CType(Me.Resource, IBindingOwner))

            For Each binding In bindings
                DirectCast(bindingManagementResource.Bindings.Value, PowerList(Of Binding)).Remove(binding)
            Next
        End Sub

        Public Function HasBindings() As Boolean
            Return Me.GetBindings().Count <> 0
        End Function

        Public Function HasBinding(name As String) As Boolean
            Return Me.GetBinding(name) IsNot Nothing
        End Function

        Public Function GetBindings() As List(Of Binding)
            Dim bindingManagementResource = GetBindingManagementResource()

            If (bindingManagementResource Is Nothing) Then
                Return New List(Of Binding)
            End If

            Return bindingManagementResource.Bindings.Value.GetBindings(CType(Me.Resource, IBindingOwner))
        End Function

        Public Function GetBinding(name As String) As Binding
            Dim bindingManagementResource = GetBindingManagementResource()

            If (bindingManagementResource Is Nothing) Then
                Return Nothing
            End If

            Return bindingManagementResource.Bindings.Value.GetBindings(CType(Me.Resource, IBindingOwner), name).FirstOrDefault()
        End Function

        ' Use this method in the SetupReferences method to create and configure a resource's bindings.
        Public Sub SetupBindings()
            For Each info As BindingRegistrationInfo In Me.m_BindingInfo.Values
                SetupBinding(info.Name)
            Next
        End Sub

        ' Use this method to setup a specific binding.
        Public Sub SetupBinding(name As String)
            ' Example: if the predicate rejects "Feedback", SetupBinding("Feedback") deletes any
            ' existing Feedback binding and stops. The name stays registered, so it can come back
            ' once the predicate accepts it.
            If Not IsBindingEffective(name) Then
                RemoveBinding(name)
                Return
            End If

            Dim binding = GetBinding(name)
            If binding IsNot Nothing Then
                SetupBinding(binding)

                Return
            End If

            ' CreateBinding also runs the setup action on the new binding, so every path that
            ' keeps a binding ends with its setup applied.
            CreateBinding(name)
        End Sub

        Private Sub SetupBinding(binding As Binding)
            Dim info As BindingRegistrationInfo = Nothing
            ' Bindings whose name is not registered here are left untouched.
            If Not Me.m_BindingInfo.TryGetValue(binding.Name.Value, info) Then
                Return
            End If

            If info.SetupMethod IsNot Nothing Then
                info.SetupMethod.Invoke(binding)
            End If
        End Sub

        Private Function IsBindingEffective(name As String) As Boolean
            If EffectiveBindingPredicate Is Nothing Then
                Return True
            End If

            Return EffectiveBindingPredicate(name)
        End Function

        Public Function GetBindingManagementResource() As IP2BindingManagementResource
            ' Requests the inactive IP2BindingManagementResource at index 0 from the resource
            ' manager. The null-conditional call yields Nothing when the resource has no
            ' ResourceManager, which is the case every caller's Nothing check handles.
            Return CType(DirectCast(Me.Resource, AdvancedConfigurableResource).ResourceManager?.CreateInactiveResource(GetType(IP2BindingManagementResource), 0), IP2BindingManagementResource)
        End Function

    End Class

End Namespace
