Imports System.ComponentModel
Imports System.Reflection

Namespace Properties

    ''' <summary>
    ''' Represents an ObjectProperty object in the TypeDescriptor space.
    ''' </summary>
    ''' <remarks>
    ''' A ObjectPropertyDescriptor object is topologically above a ObjectProperty in the caller's TypeDescriptor namespace. 
    ''' A ObjectPropertyDescriptorCollection is a wrapper for a collection of ObjectPropertyDescriptor objects.
    ''' </remarks>
    Public Class ObjectPropertyDescriptor
        Inherits System.ComponentModel.PropertyDescriptor

        ''' <summary>
        ''' Property represented by this property descriptor.
        ''' </summary>
        Private m_Property As ObjectProperty
        ''' <summary>
        ''' Property represented by this property descriptor.
        ''' </summary>
        Public ReadOnly Property [Property]() As ObjectProperty
            Get
                Return m_Property
            End Get
        End Property


        ''' <summary>
        ''' Taken from the runtime type of the property's Owner; the descriptor is bound to that one
        ''' owner.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentType() As System.Type
            Get
                Return m_Property.Owner.GetType
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return m_Property.IsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType() As System.Type
            Get
                Return m_Property.ValueType
            End Get
        End Property

        Public Overrides ReadOnly Property Attributes() As System.ComponentModel.AttributeCollection
            Get
                ' Attributes come from the CLR property of the same name on the owner's type. That
                ' type must therefore declare a public property with this Name. The array is
                ' rebuilt on every access.
                Dim attrs() As Attribute = Attribute.GetCustomAttributes(m_Property.Owner.GetType.GetProperty(m_Property.Name), True)
                Dim list(attrs.Length - 1) As Attribute
                Dim i As Integer
                For i = 0 To attrs.Length - 1
                    list(i) = attrs(i)
                Next
                Return New AttributeCollection(list)
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ObjectPropertyDescriptor">class</see>.
        ''' </summary>
        ''' <param name="prop">
        ''' The ObjectProperty of which an Descriptor is generetad.
        ''' </param>
        Public Sub New(ByVal prop As ObjectProperty)
            ' No attributes are passed to the base; the Attributes override supplies them instead.
            MyBase.New(prop.Name, Nothing)
            m_Property = prop
        End Sub

        ''' <summary>
        ''' Returns whether resetting the <see cref="ObjectProperty">property</see> to it's default value will change the value of the source.
        ''' </summary>
        ''' <param name="component">
        ''' The component to test for reset capability. In this implementation, it is ignored.
        ''' </param>
        ''' <returns>
        ''' Always false.
        ''' </returns>
        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            ' Returning False keeps designers from offering a reset, which matches the empty
            ' ResetValue.
            Return False
        End Function

        ''' <summary>
        ''' Resets the value of the property to its default value.
        ''' </summary>
        ''' <param name="component">
        ''' The component to reset the property value on.
        ''' </param>
        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub

        ''' <summary>
        ''' Gets the value of the property.
        ''' </summary>
        ''' <param name="component">
        ''' The component from which to get the value. In this implementation, it is ignored.
        ''' </param>
        ''' <returns>
        ''' The value of the <see cref="ObjectProperty">property</see>
        ''' </returns>
        Public Overrides Function GetValue(ByVal component As Object) As Object
            ' The component argument is ignored. The descriptor always reads and writes the one
            ' property it was built for, whatever object a grid passes in.
            Return m_Property.Value
        End Function
        ''' <summary>
        ''' Sets the value of the property.
        ''' </summary>
        ''' <param name="component">
        ''' The component to set the value of the property on. In this implementation, it is ignored.
        ''' </param>
        ''' <param name="value">
        ''' The new value.
        ''' </param>
        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            m_Property.Value = value
        End Sub


        ''' <summary>
        ''' Indicates whether the value of the <see cref="ObjectProperty">property</see> should be persisted.
        ''' </summary>
        ''' <param name="component">
        ''' The component. In this implementation, it is ignored.
        ''' </param>
        ''' <returns>
        ''' Always true.
        ''' </returns>
        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            ' Returning True marks every value as differing from its default, so designers persist
            ' it in all cases.
            Return True
        End Function

    End Class

End Namespace
