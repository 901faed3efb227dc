' An assembly-level attribute that pairs a type to be extended with the type that extends it.
' ApplicationExtensionManager reads these pairs from loaded assemblies and later creates
' ExtensionType instances with Activator.
Namespace Application

    <System.AttributeUsage(System.AttributeTargets.Assembly)>
    Public Class ExtensionAttribute
        Inherits Attribute

        Private m_TypeToExtend As Type
        Private m_ExtensionType As Type

        Public ReadOnly Property TypeToExtend As Type
            Get
                Return m_TypeToExtend
            End Get
        End Property

        Public ReadOnly Property ExtensionType As Type
            Get
                Return m_ExtensionType
            End Get
        End Property

        ''' <summary>
        ''' Both types are stored as given, and the constructor does not check them.
        ''' </summary>
        Public Sub New(ByVal typeToExtend As Type, ByVal extensionType As Type)
            m_TypeToExtend = typeToExtend
            m_ExtensionType = extensionType
        End Sub

    End Class

End Namespace
