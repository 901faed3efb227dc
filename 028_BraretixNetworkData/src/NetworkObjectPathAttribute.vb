''' <summary>
''' The object's path. When decorating with the attributing, one can provide the type of the object that will be acting as the owner of this object.
''' </summary>
''' <remarks>For instance, if an object of type T is created and it is generally used as a child of type A, it should be decorated with this attribute.
''' The owner type could be specified as a type or as an object.</remarks>
<AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)>
Public NotInheritable Class NetworkObjectPathAttribute
    Inherits Attribute

    ''' <summary>
    ''' Set only by the constructor, and may be Nothing if Nothing was passed in.
    ''' </summary>
    Private m_ObjectType As Type

    ''' <summary>
    ''' The type of the object that owns this object.
    ''' </summary>
    Public ReadOnly Property ObjectType As Type
        Get
            Return m_ObjectType
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of the <see cref="NetworkObjectPathAttribute"/> class.
    ''' </summary>
    ''' <param name="objectType">The type of <see cref="INetworkObject">object</see> of the owner object.</param>
    Public Sub New(objectType As Type)
        ' The type is stored as given, with no check that it implements INetworkObject.
        Me.m_ObjectType = objectType
    End Sub

End Class
