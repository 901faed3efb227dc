Namespace UI.Enums
''' <summary>
''' Attribute for methods and properties that names a link key and, for list-bound controls, the
''' item type, the selection property, the list property and the item key property. All setters are
''' Protected, so values are fixed at construction except through subclasses.
''' </summary>
<AttributeUsage(AttributeTargets.Method Or AttributeTargets.[Property])> _
Public Class LinkAttribute
    Inherits Attribute

    Private m_ListItemType As System.Type
    Private m_Key As String
    Private m_SelectedItemName As String
    Private m_ItemsName As String
    Private m_ItemCheckLinkKey As String

    Public Property SelectedItemName() As String
        Get
            Return m_SelectedItemName
        End Get
        Protected Set(ByVal value As String)
            m_SelectedItemName = value
        End Set
    End Property

    Public Property ItemsName() As String
        Get
            Return m_ItemsName
        End Get
        Protected Set(ByVal value As String)
            m_ItemsName = value
        End Set
    End Property

    Public Property ItemCheckingLinkKey() As String
        Get
            Return m_ItemCheckLinkKey
        End Get
        Protected Set(ByVal value As String)
            m_ItemCheckLinkKey = value
        End Set
    End Property

    Public Property ListItemType() As System.Type
        Get
            Return m_ListItemType
        End Get
        Protected Set(ByVal value As System.Type)
            m_ListItemType = value
        End Set
    End Property

    Public Property Key() As String
        Get
            Return m_Key
        End Get
        Protected Set(ByVal value As String)
            m_Key = value
        End Set
    End Property

    ''' <summary>
    ''' The key is stored as text, so enum and string keys are both accepted. It must not be
    ''' Nothing, because ToString is called on it.
    ''' </summary>
    Public Sub New(ByVal listItemType As System.Type, ByVal selectedItemName As String, ByVal listName As String, ByVal itemCheckingLinkKey As String, ByVal key As Object)
        Me.ListItemType = listItemType
        Me.Key = key.ToString
        Me.SelectedItemName = selectedItemName
        Me.ItemsName = listName
        Me.ItemCheckingLinkKey = itemCheckingLinkKey
    End Sub

    ''' <summary>
    ''' Key-only form, as in Link("CurrentItem"). It has no list item type and blank member names.
    ''' </summary>
    Public Sub New(ByVal key As Object)
        MyClass.New(Nothing, "", "", "", key)
    End Sub


End Class
End Namespace
