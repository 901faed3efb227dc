' Describes one dynamic property through delegates instead of a real member. A get callback and a
' set callback read and write the value on a given object. An optional query callback decides
' whether the property applies to a particular instance. An optional default value enables reset
' and default comparison. ObjectActionManager keeps these per type, and DynamicPropertyDescriptor
' exposes them to a property grid by calling GetValue, SetValue, IsPropertyValid, CanResetValue
' and ResetValue. The property counts as read-only exactly when no set callback was given.
Imports System.ComponentModel
Imports System.Drawing.Design
''' <summary>
''' Definition of a dynamic object property
''' </summary>
Public Class ObjectPropertyInfo

    Private m_Text As String
    Private m_Description As String
    Private m_PropertyType As Type
    Private m_Category As String
    Private m_Editor As UITypeEditor
    Private m_DefaultValue As Object
    Private m_Converter As TypeConverter
    Private m_GetValueCallback As ObjectGetPropertyValueCallback
    Private m_SetValueCallback As ObjectSetPropertyValueCallback
    Private m_QueryCallback As ObjectPropertyQueryCallback
    Private m_Attributes As List(Of Attribute)
    ''' <summary>
    ''' This flag tells "no default" apart from a default of Nothing, which the DefaultValue field
    ''' alone cannot do.
    ''' </summary>
    Private m_UseDefaultIsSet As Boolean

    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal value As String)
            m_Text = value
        End Set
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return m_Description
        End Get
    End Property

    Public Property Category() As String
        Get
            Return m_Category
        End Get
        Set(ByVal value As String)
            m_Category = value
        End Set
    End Property

    Public Property Editor() As UITypeEditor
        Get
            Return m_Editor
        End Get
        Set(ByVal value As UITypeEditor)
            m_Editor = value
        End Set
    End Property

    Public ReadOnly Property PropertyType() As Type
        Get
            Return m_PropertyType
        End Get
    End Property

    Public Property Converter() As TypeConverter
        Get
            Return m_Converter
        End Get
        Set(ByVal value As TypeConverter)
            m_Converter = value
        End Set
    End Property

    Public Property DefaultValue() As Object
        Get
            Return m_DefaultValue
        End Get
        Set(ByVal value As Object)
            m_DefaultValue = value
            ' Assigning any value, including Nothing, turns on default handling for reset and
            ' serialization.
            m_UseDefaultIsSet = True
        End Set
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            ' Read-only is derived from the missing setter; no separate flag is kept.
            Return m_SetValueCallback Is Nothing
        End Get
    End Property

    Public ReadOnly Property Attributes() As List(Of Attribute)
        Get
            ' The list is created lazily. Callers fill it before descriptors are built, because
            ' ObjectConverter copies it into each descriptor.
            If (m_Attributes Is Nothing) Then
                m_Attributes = New List(Of Attribute)
            End If
            Return m_Attributes
        End Get
    End Property

    Protected ReadOnly Property SetValueCallback() As ObjectSetPropertyValueCallback
        Get
            Return m_SetValueCallback
        End Get
    End Property

    Protected ReadOnly Property GetValueCallback() As ObjectGetPropertyValueCallback
        Get
            Return m_GetValueCallback
        End Get
    End Property

    Protected ReadOnly Property QueryCallback() As ObjectPropertyQueryCallback
        Get
            Return m_QueryCallback
        End Get
    End Property

    ''' <summary>
    ''' Description, category and query callback stay Nothing here. With no query callback, the
    ''' property applies to every object.
    ''' </summary>
    Public Sub New(ByVal text As String,
                   ByVal propertyType As Type,
                   ByVal getValueCallback As ObjectGetPropertyValueCallback,
                   ByVal setValueCallback As ObjectSetPropertyValueCallback)
        m_Text = text
        m_PropertyType = propertyType
        m_GetValueCallback = getValueCallback
        m_SetValueCallback = setValueCallback
    End Sub

    Public Sub New(ByVal text As String,
                   ByVal propertyType As Type,
                   ByVal getValueCallback As ObjectGetPropertyValueCallback,
                   ByVal setValueCallback As ObjectSetPropertyValueCallback,
                   ByVal description As String,
                   ByVal category As String,
                   ByVal queryCallback As ObjectPropertyQueryCallback)
        m_Text = text
        m_Description = description
        m_Category = category
        m_PropertyType = propertyType
        m_GetValueCallback = getValueCallback
        m_SetValueCallback = setValueCallback
        m_QueryCallback = queryCallback
    End Sub

    Public Overridable Function GetValue(ByVal obj As Object) As Object
        If (m_GetValueCallback IsNot Nothing) Then
            Return m_GetValueCallback.Invoke(Me, obj)
        Else
            ' With no getter the value reads as Nothing, so a default of Nothing then compares
            ' equal.
            Return Nothing
        End If
    End Function

    Public Overridable Sub SetValue(ByVal obj As Object, ByVal value As Object)
        If (m_SetValueCallback IsNot Nothing) Then
            ' With no setter the write is silently dropped, which matches IsReadOnly being True.
            m_SetValueCallback.Invoke(Me, obj, value)
        End If
    End Sub

    Public Overridable Function IsPropertyValid(ByVal obj As Object) As Boolean
        If (m_QueryCallback Is Nothing) Then
            Return True
        Else
            ' The query callback receives this info and the object, so one callback can serve
            ' several properties.
            Return m_QueryCallback.Invoke(Me, obj)
        End If
    End Function

    Public Overridable Function CanResetValue(ByVal onObject As Object) As Boolean
        If m_UseDefaultIsSet Then
            ' Uses VB late-bound inequality for convertible values, so boxed values compare by
            ' value, e.g. 10 and 10 count as equal; other types compare with Object.Equals.
            ' With no default set, a reset is always offered.
            Dim current As Object = GetValue(onObject)
            If (current Is Nothing OrElse TypeOf current Is IConvertible) AndAlso
               (DefaultValue Is Nothing OrElse TypeOf DefaultValue Is IConvertible) Then
                Return current <> DefaultValue
            End If
            ' Non-convertible values, such as a Font, reach this line and compare with
            ' Object.Equals.
            Return Not Object.Equals(current, DefaultValue)
        Else
            Return True
        End If
    End Function

    Public Overridable Sub ResetValue(ByVal onObject As Object)
        ' This only acts when a default was set; otherwise the current value stays as it is.
        If m_UseDefaultIsSet Then
            SetValue(onObject, DefaultValue)
        End If
    End Sub

End Class
