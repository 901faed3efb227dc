Imports System.ComponentModel.Design
''' <summary>
''' Shared registry keyed by the exact type an action or property was registered for, whether class
''' or interface. Lookups match an object through its base classes and the interfaces they
''' implement.
''' </summary>
Public NotInheritable Class ObjectActionManager

    Private Shared m_ObjectActions As New Dictionary(Of Type, List(Of ObjectActionInfo))
    Private Shared m_ObjectProperties As New Dictionary(Of Type, List(Of ObjectPropertyInfo))

    ''' <summary>
    ''' Registering the same action twice stores it twice for that type. GetActionsForObject still
    ''' returns it once because it skips actions it already holds.
    ''' </summary>
    Public Shared Sub RegisterObjectAction(ByVal objectType As Type, ByVal action As ObjectActionInfo)
        Dim actions As List(Of ObjectActionInfo)
        If Not m_ObjectActions.ContainsKey(objectType) Then
            actions = New List(Of ObjectActionInfo)
            m_ObjectActions.Add(objectType, actions)
        Else
            actions = m_ObjectActions.Item(objectType)
        End If
        actions.Add(action)
    End Sub

    ''' <summary>
    ''' An unknown type or action is ignored. Remove drops only the first occurrence, so an action
    ''' registered twice stays listed once.
    ''' </summary>
    Public Shared Sub UnregisterObjectAction(ByVal objectType As Type, ByVal action As ObjectActionInfo)
        If m_ObjectActions.ContainsKey(objectType) Then
            Dim actions As List(Of ObjectActionInfo) = m_ObjectActions.Item(objectType)
            If actions.Contains(action) Then
                actions.Remove(action)
            End If
        End If
    End Sub

    Public Shared Sub RegisterObjectProperty(ByVal objectType As Type, ByVal prop As ObjectPropertyInfo)
        Dim ops As List(Of ObjectPropertyInfo)
        If Not m_ObjectProperties.ContainsKey(objectType) Then
            ops = New List(Of ObjectPropertyInfo)
            m_ObjectProperties.Add(objectType, ops)
        Else
            ops = m_ObjectProperties.Item(objectType)
        End If
        ops.Add(prop)
    End Sub

    Public Shared Sub UnregisterObjectProperty(ByVal objectType As Type, ByVal prop As ObjectPropertyInfo)
        If m_ObjectProperties.ContainsKey(objectType) Then
            Dim ops As List(Of ObjectPropertyInfo) = m_ObjectProperties.Item(objectType)
            If ops.Contains(prop) Then
                ops.Remove(prop)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Actions with sub-actions are left out. Each verb carries the object and the action in its
    ''' Properties so OnVerbInvoke can find both.
    ''' </summary>
    Public Shared Function GetVerbsForObject(ByVal obj As Object) As DesignerVerbCollection
        Dim verbs As New DesignerVerbCollection
        Dim actions As List(Of ObjectActionInfo) = GetActionsForObject(obj)
        For Each info As ObjectActionInfo In actions
            If Not info.HasSubActions Then
                Dim verb As New DesignerVerb(info.Text, AddressOf OnVerbInvoke)
                verb.Properties.Add("Object", obj)
                verb.Properties.Add("Action", info)
                verbs.Add(verb)
            End If
        Next
        Return verbs
    End Function

    ''' <summary>
    ''' obj must not be Nothing, since obj.GetType is called on it. IsActionValid runs against obj
    ''' for every candidate on every call.
    ''' </summary>
    Public Shared Function GetActionsForObject(ByVal obj As Object) As List(Of ObjectActionInfo)
        Dim actions As New List(Of ObjectActionInfo)
        ' Enumerate all the types derived by the specified obj starting from the deepest up
        Dim objType As Type = obj.GetType
        Do While objType IsNot Nothing
            ' Enumerate all the actions register with the specified object type
            If (m_ObjectActions.ContainsKey(objType)) Then
                For Each info As ObjectActionInfo In m_ObjectActions(objType)
                    If Not actions.Contains(info) AndAlso _
                       info.IsActionValid(obj) Then
                        actions.Add(info)
                    End If
                Next
            End If
            ' Loop through the interface implmented by the object type enumerated by the loop
            ' and add all the valid action for this object to the result list
            Dim objTypeInterfaces() As Type = objType.GetInterfaces
            ' GetInterfaces also returns inherited interfaces, so the same interface comes up
            ' again at each base level. The Contains check keeps each action once.
            For Each objTypeInterface As Type In objTypeInterfaces
                If m_ObjectActions.ContainsKey(objTypeInterface) Then
                    For Each info As ObjectActionInfo In m_ObjectActions(objTypeInterface)
                        If Not actions.Contains(info) AndAlso _
                           info.IsActionValid(obj) Then
                            actions.Add(info)
                        End If
                    Next
                End If
            Next

            objType = objType.BaseType
        Loop
        ' Puts higher weights first, e.g. weights 1, 5, 3 come out 5, 3, 1. List.Sort is not
        ' stable, so actions with equal weight may lose their registration order.
        actions.Sort(AddressOf OnSortActionsByDefault)
        Return actions
    End Function

    Public Shared Function OnSortActionsByDefault(ByVal x As ObjectActionInfo, ByVal y As ObjectActionInfo) As Integer
        ' Sort the actions by weight: the higher the no earlier in the list
        If x.Equals(y) Then
            Return 0
            ' Y weight greater than x ?
        ElseIf x.DefaultWeight < y.DefaultWeight Then
            ' return 1 => y should be before x
            Return 1
        ElseIf x.DefaultWeight > y.DefaultWeight Then
            ' x weight is greater than y weight return -1 => x should be before y
            Return -1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Same walk as GetActionsForObject but unsorted: derived type first, then its interfaces, then
    ''' each base type in turn. obj must not be Nothing.
    ''' </summary>
    Public Shared Function GetPropertiesForObject(ByVal obj As Object) As List(Of ObjectPropertyInfo)
        Dim props As New List(Of ObjectPropertyInfo)
        ' Enumerate all the types derived by the specified obj starting from the deepest up
        Dim objType As Type = obj.GetType
        Do While objType IsNot Nothing
            ' Enumerate all the actions register with the specified object type
            If (m_ObjectProperties.ContainsKey(objType)) Then
                For Each info As ObjectPropertyInfo In m_ObjectProperties(objType)
                    If Not props.Contains(info) AndAlso _
                       info.IsPropertyValid(obj) Then
                        props.Add(info)
                    End If
                Next
            End If
            ' Loop through the interface implmented by the object type enumerated by the loop
            ' and add all the valid action for this object to the result list
            Dim objTypeInterfaces() As Type = objType.GetInterfaces
            For Each objTypeInterface As Type In objTypeInterfaces
                If m_ObjectProperties.ContainsKey(objTypeInterface) Then
                    For Each info As ObjectPropertyInfo In m_ObjectProperties(objTypeInterface)
                        If Not props.Contains(info) AndAlso _
                           info.IsPropertyValid(obj) Then
                            props.Add(info)
                        End If
                    Next
                End If
            Next

            objType = objType.BaseType
        Loop
        Return props
    End Function

    ''' <summary>
    ''' sender must be a verb built by GetVerbsForObject, which stores the "Object" and "Action"
    ''' entries read here.
    ''' </summary>
    Private Shared Sub OnVerbInvoke(ByVal sender As Object, ByVal e As EventArgs)
        Dim obj As Object = CType(sender, DesignerVerb).Properties.Item("Object")
        Dim action As ObjectActionInfo = CType(CType(sender, DesignerVerb).Properties.Item("Action"), ObjectActionInfo)
        action.InvokeAction(obj)
    End Sub

End Class
