Imports System.Runtime.CompilerServices
Imports Braretix.Gpl.Model.Configuration

Namespace Configuration
    ''' <summary>
    ''' This attribute allows resource types to be associated with a particular platform.  This information is stored in
    ''' a property on the class.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class PlatformResourceAttribute
        Inherits Attribute
        Private _PlatformType As Type
        Public ReadOnly Property PlatformType() As Type
            Get
                Return Me._PlatformType
            End Get
        End Property

        Public Sub New(platformType As Type)
            Me._PlatformType = platformType
        End Sub

        ''' <summary>
        ''' An abstract or interface platform type accepts every type assignable to it, including
        ''' derived ones.
        ''' </summary>
        Public Function IsSupported(platformType As Type) As Boolean
            If Me.PlatformType.IsAbstract OrElse Me.PlatformType.IsInterface Then
                Return Me.PlatformType.IsAssignableFrom(platformType)
            Else
                ' A concrete platform type accepts only that exact type, so a subclass of it is
                ' rejected.
                Return Me.PlatformType Is platformType
            End If

        End Function
    End Class
End Namespace
