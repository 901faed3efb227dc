' Reflection-based rules that copy or reset one named property across a list of items.
' GenericPropertyInfoBase reads and writes the property named by PropertyName through
' Type.InvokeMember on each object's runtime type, and subclasses put their rule in ActionEx. The
' public Action casts its untyped arguments to the list type G and item type P, then calls
' ActionEx. PropertyGroupDisplayInfo copies the reference item's value onto every listed item.
' PropertyGroupStateInfo, when the reference item holds SelectedValue, sets every other item to
' NotSelectedValue. Both ActionEx implementations return False on every path.
Namespace UI.Controls
Public MustInherit Class GenericPropertyInfoBase(Of T, G As IList(Of P), P)
    Inherits PropertyInfoBase

    Protected MustOverride Function ActionEx(items As G, value As P) As Boolean

    Public Sub New(ByVal value As Object, ByVal propertyname As String)
        MyBase.New(value, propertyname)
    End Sub

    Public Overrides Function IsConcerned(ByVal name As String) As Boolean
        Return (Not String.IsNullOrEmpty(PropertyName) AndAlso PropertyName.Equals(name))
    End Function

    ''' <summary>
    ''' The value must not be Nothing, because GetType would throw. The property is looked up on the
    ''' runtime type, so any object with a public property of that name works, and the Object result
    ''' is converted to T on return.
    ''' </summary>
    Protected Function GetPropertyValue(ByVal value As Object) As T
        Dim valueType As Type = value.GetType()
        Return valueType.InvokeMember(PropertyName, System.Reflection.BindingFlags.GetProperty, Nothing, value, Nothing)
    End Function

    Protected Sub SetPropertyValue(ByVal item As Object, value As T)
        Dim itemType As Type = item.GetType()
        itemType.InvokeMember(PropertyName, System.Reflection.BindingFlags.SetProperty, Nothing, item, New Object() {value})
    End Sub


End Class

Public Class PropertyGroupDisplayInfo(Of T, G As IList(Of P), P)
    Inherits GenericPropertyInfoBase(Of T, G, P)

    Public Sub New(ByVal owner As Object, ByVal propertyname As String)
        MyBase.New(owner, propertyname)
    End Sub

    Protected Overrides Function ActionEx(items As G, Value As P) As Boolean
        Dim result As Boolean = False
        If Value Is Nothing Then Return result
        Dim colorValue As T = Me.GetPropertyValue(Value)
        ' If the reference item is itself in the list, it is written back with its own value.
        For Each item As P In items
            Me.SetPropertyValue(item, colorValue)
        Next
        Return result
    End Function

    Public Overrides Function Action(items As Object, value As Object) As Boolean
        ' The casts throw InvalidCastException when the arguments are not a G and a P.
        Return Me.ActionEx(CType(items, G), CType(value, P))
    End Function
End Class

Public Class PropertyGroupStateInfo(Of T, G As IList(Of P), P)
    Inherits GenericPropertyInfoBase(Of T, G, P)
    Public Property SelectedValue As T
    Public Property NotSelectedValue As T

    Public Sub New(ByVal owner As Object, ByVal propertyName As String, ByVal selectedValue As T, ByVal notSelectedValue As T)
        MyBase.New(owner, propertyName)
        Me.SelectedValue = selectedValue
        Me.NotSelectedValue = notSelectedValue
    End Sub

    ''' <summary>
    ''' When Value takes the selected state, every other item is set to the not-selected state.
    ''' </summary>
    Protected Overrides Function ActionEx(items As G, Value As P) As Boolean
        Dim result As Boolean = False
        ' Object.Equals also copes with Nothing. For example, with SelectedValue True and the
        ' reference item's property False, the method returns before any item changes.
        If Value Is Nothing OrElse Not Object.Equals(Me.GetPropertyValue(Value), Me.SelectedValue) Then Return result
        For Each item As P In items
            ' For reference types that do not override Equals, this compares identity, so only the
            ' reference instance keeps its state.
            If Not Object.Equals(item, Value) Then Me.SetPropertyValue(item, Me.NotSelectedValue)
        Next
        Return result
    End Function

    Public Overrides Function Action(items As Object, value As Object) As Boolean
        Return Me.ActionEx(CType(items, G), CType(value, P))
    End Function


End Class

End Namespace
