Namespace UIPlatforms

    ''' <summary>
    ''' This attribute is used to specify that an IOPlatform which inherits UIPlatform 
    ''' and which is decorated with it supports a specific Platform type.
    ''' </summary>
    <AttributeUsage( AttributeTargets.Class )>
    Public Class SupportsDevicePlatformTypeAttribute
        Inherits Attribute

        ''' <summary>
        ''' The manager compares this type by identity, so it matches only that exact device
        ''' platform type. A class derived from it is not matched.
        ''' </summary>
        Private m_SupportedType As Type

        ''' <summary>
        ''' Gets the type of the IOPlatform this attribute can be applied to and 
        ''' which supports the specified <see cref="SupportedType"/>. 
        ''' </summary>
        Public ReadOnly Property SupportedType As Type
            Get
                Return m_SupportedType
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the <see cref="SupportsDevicePlatformTypeAttribute"/>
        ''' attribute.
        ''' </summary>
        ''' <param name="supportedType">The <see cref="Platform"/> type to which this 
        ''' attribute is applied. </param>
        Public Sub New( ByVal supportedType As Type )
            m_SupportedType = supportedType
        End Sub

    End Class
End Namespace
