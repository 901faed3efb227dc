' Lets a property grid show an object's own reflected properties plus the dynamic properties
' registered for its type in ObjectActionManager. GetProperties copies the standard descriptors
' first. It then asks ObjectActionManager for the ObjectPropertyInfo entries that apply to the
' value and wraps each one in a DynamicPropertyDescriptor. That descriptor forwards its metadata,
' editor, converter, value reads, writes and resets to the ObjectPropertyInfo. When the component
' is sited, SetValue also sends designer change notifications around the write.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Friend Class ObjectConverter
    Inherits TypeConverter

    Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetProperties(ByVal context As ComponentModel.ITypeDescriptorContext, _
                                            ByVal value As Object, _
                                            ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
        ' The collection is created with readOnly False so that the Add calls below are allowed.
        Dim propColl As System.ComponentModel.PropertyDescriptorCollection = New ComponentModel.PropertyDescriptorCollection(New System.ComponentModel.PropertyDescriptor() {}, False)
        Dim coll As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(value, attributes)
        Dim desc As System.ComponentModel.PropertyDescriptor
        For Each desc In coll
            Call propColl.Add(desc)
        Next desc
        ' GetPropertiesForObject walks the value's type, its base types and their interfaces. It
        ' keeps only entries whose query callback accepts this value, so the dynamic set can
        ' differ between instances of one type.
        Dim list As List(Of ObjectPropertyInfo) = ObjectActionManager.GetPropertiesForObject(value)
        Dim prop As ObjectPropertyInfo
        For Each prop In list
            ' The info's own attribute list is copied to an array at this moment, so attributes
            ' added to it later only show up the next time the grid asks for properties.
            Call propColl.Add(New DynamicPropertyDescriptor(prop, prop.Attributes.ToArray))
        Next
        Return propColl
    End Function

End Class

Friend Class DynamicPropertyDescriptor
    Inherits PropertyDescriptor

    Private m_PropertyInfo As ObjectPropertyInfo

    Public Overrides ReadOnly Property Description() As String
        Get
            Return m_PropertyInfo.Description
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return m_PropertyInfo.IsReadOnly
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType() As System.Type
        Get
            Return m_PropertyInfo.PropertyType
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentType() As System.Type
        Get
            ' No owning type is given; the descriptor acts on whatever component is passed to
            ' GetValue or SetValue.
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Category() As String
        Get
            Return m_PropertyInfo.Category
        End Get
    End Property

    Public Overrides ReadOnly Property Converter() As System.ComponentModel.TypeConverter
        Get
            ' Without a custom converter, the base class picks the default converter for
            ' PropertyType.
            If (m_PropertyInfo.Converter IsNot Nothing) Then
                Return m_PropertyInfo.Converter
            Else
                Return MyBase.Converter
            End If
        End Get
    End Property

    ''' <summary> Create a new instance of an DynamicPropertyDescriptor type
    ''' </summary>
    ''' <param name="propInfo">The property information class</param>
    Public Sub New(ByVal propInfo As ObjectPropertyInfo)
        ' The descriptor's name is taken from Text once, here; changing Text afterwards does not
        ' rename an existing descriptor.
        MyBase.New(propInfo.Text, Nothing)
        m_PropertyInfo = propInfo
    End Sub

    ''' <summary> Create a new instance of an DynamicPropertyDescriptor type
    ''' </summary>
    Public Sub New(ByVal propInfo As ObjectPropertyInfo, ByVal attributes As Attribute())
        MyBase.New(propInfo.Text, attributes)
        m_PropertyInfo = propInfo
    End Sub

    ''' <summary>
    ''' Gets an editor of the specified editorBaseType
    ''' </summary>
    ''' <param name="editorBaseType">The type of the editor to retrieve</param>
    ''' <returns>The associate editor object</returns>
    Public Overrides Function GetEditor(ByVal editorBaseType As Type) As Object
        ' A custom editor is returned whatever editorBaseType is asked for. Only when none is set
        ' does the base lookup by type happen.
        If (m_PropertyInfo.Editor Is Nothing) Then
            Return MyBase.GetEditor(editorBaseType)
        Else
            Return m_PropertyInfo.Editor
        End If
    End Function

    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
        ' Comparison with the default is left to ObjectPropertyInfo.CanResetValue.
        Return m_PropertyInfo.CanResetValue(component)
    End Function

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return m_PropertyInfo.GetValue(component)
    End Function

    Public Overrides Sub ResetValue(ByVal component As Object)
        m_PropertyInfo.ResetValue(component)
    End Sub

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        ' if the component is an object handle by VS, we registers the object
        Dim vsComponent As System.ComponentModel.IComponent = TryCast(component, System.ComponentModel.IComponent)
        Dim changeService As System.ComponentModel.Design.IComponentChangeService = Nothing
        Dim oldValue As Object = Nothing
        ' Notifications are sent only for an IComponent with a site that supplies
        ' IComponentChangeService; any other object is just written. The old value is read before
        ' OnComponentChanging is raised, and both happen before the write.
        If (vsComponent IsNot Nothing) Then
            Dim site As System.ComponentModel.ISite = vsComponent.Site
            If site IsNot Nothing Then
                changeService = CType(site.GetService(GetType(System.ComponentModel.Design.IComponentChangeService)), System.ComponentModel.Design.IComponentChangeService)
                If (changeService IsNot Nothing) Then
                    oldValue = GetValue(component)
                    changeService.OnComponentChanging(component, Me)
                End If
            End If
        End If

        m_PropertyInfo.SetValue(component, value)

        ' OnComponentChanged follows only a matching OnComponentChanging, and only when the value
        ' really differs. For example, setting 5 over 5 raises Changing but not Changed.
        If (changeService IsNot Nothing) AndAlso Not Object.Equals(oldValue, value) Then
            changeService.OnComponentChanged(component, Me, oldValue, value)
        End If
    End Sub

    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
        ' Serialization follows the same rule as reset. When a default exists, only values that
        ' differ from it are written; when no default exists, the value is always written.
        Return m_PropertyInfo.CanResetValue(component)
    End Function

End Class
