' Links an enum-typed property to a list control whose items carry a numeric key, using reflection
' in both directions. GetControlValue reads the control's selected item and maps it to a member of
' the destination enum. SetControlValue does the reverse: it reads the destination value and
' selects the matching item in the control's list. Member names come from a LinkAttribute such as
' Link(GetType(EnumEditorItem), "SelectedItem", "Items", "Index", ...), so the selection property,
' the list property and the item key property must all be public instance properties.
Namespace UI.Enums
Public Class EnumListLinker
    Inherits Enums.Linker

    Private m_SelectedItemName As String
    Private m_ListPropertyName As String
    Private m_CheckingPropertyInfo As Reflection.PropertyInfo

    ''' <summary>
    ''' The selected-item and list property names come from the attribute, while the key property is
    ''' passed in as already resolved PropertyInfo.
    ''' </summary>
    Public Sub New(ByVal owner As LinkerCollection, ByVal destinationOwner As Object, ByVal destinationObjectInfo As Reflection.PropertyInfo, ByVal destinationPropertyInfo As Reflection.PropertyInfo, ByVal sourceControl As Control, ByVal checkingPropertyInfo As Reflection.PropertyInfo, ByVal linkAtt As LinkAttribute)
        MyBase.New(owner, destinationOwner, destinationObjectInfo, destinationPropertyInfo, sourceControl)
        Me.CheckingPropertyInfo = checkingPropertyInfo
        Me.SelectedItemName = linkAtt.SelectedItemName
        Me.ListPropertyName = linkAtt.ItemsName
    End Sub

    Public Property ListPropertyName() As String
        Get
            Return m_ListPropertyName
        End Get
        Set(ByVal value As String)
            m_ListPropertyName = value
        End Set
    End Property

    Public Property SelectedItemName() As String
        Get
            Return m_SelectedItemName
        End Get
        Set(ByVal value As String)
            m_SelectedItemName = value
        End Set
    End Property

    Public Property CheckingPropertyInfo() As Reflection.PropertyInfo
        Get
            Return m_CheckingPropertyInfo
        End Get
        Set(ByVal value As Reflection.PropertyInfo)
            m_CheckingPropertyInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when nothing is selected, when there is no key property, or when no enum
    ''' member converts to the item's key. For example, an item whose Index is 3 maps to the enum
    ''' member whose numeric value is 3.
    ''' </summary>
    Protected Overrides Function GetControlValue() As Object
        Dim objectDestination As Object = CType(SourceControl.GetType.InvokeMember(SelectedItemName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.GetProperty Or Reflection.BindingFlags.Public, Nothing, SourceControl, Nothing), Object)
        If objectDestination IsNot Nothing AndAlso CheckingPropertyInfo IsNot Nothing Then
            Dim destinationValue As Object = CheckingPropertyInfo.GetValue(objectDestination, Nothing)
            ' Members are tried in Enum.GetValues order, and the first equal one wins.
            For Each entry As [Enum] In [Enum].GetValues(DestinationPropertyInfo.PropertyType)
                If Convert.ChangeType(entry, CheckingPropertyInfo.PropertyType).Equals(destinationValue) Then
                    Return entry
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Leaves the selection unchanged if the destination object is Nothing or no list entry
    ''' matches.
    ''' </summary>
    Public Overrides Sub SetControlValue()
        Dim objectDestination As Object = DestinationObjectInfo.GetValue(DestinationOwner, Nothing)
        If objectDestination Is Nothing Then Return
        ' Both sides are converted to the key property's type so that an enum value and, for
        ' example, an Integer index compare equal.
        Dim valueFound As Object = Convert.ChangeType(DestinationPropertyInfo.GetValue(objectDestination, Nothing), CheckingPropertyInfo.PropertyType)
        For Each entry As Object In CType(SourceControl.GetType.InvokeMember(Me.ListPropertyName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.GetProperty Or Reflection.BindingFlags.Public, Nothing, SourceControl, Nothing), System.Collections.IEnumerable)
            Dim finalValue As Object = Convert.ChangeType(CheckingPropertyInfo.GetValue(entry, Nothing), CheckingPropertyInfo.PropertyType)
            If finalValue.Equals(valueFound) Then
                SourceControl.GetType.InvokeMember(SelectedItemName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.SetProperty Or Reflection.BindingFlags.Public, Nothing, SourceControl, New Object() {entry})
                Exit Sub
            End If
        Next
    End Sub
End Class
End Namespace
