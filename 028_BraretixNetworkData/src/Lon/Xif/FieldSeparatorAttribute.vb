' Attribute that carries a prefix string and an extension string for an enum or field, with both
' defaulting to empty.
Namespace Lon.Xif
    ''' <summary>
    ''' Represents the format of data
    ''' Types are as follows:
    ''' 0. ### ####"
    ''' 1. ### ## ####"
    ''' 2. ####"
    ''' </summary>
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class FieldSeparatorAttribute
        Inherits Attribute

#Region "Constructors"

        Public Sub New(prefix As String)
            MyBase.New()
            Me.Prefix = prefix
            ' Extension keeps its empty initial value, because MyClass.Extension reads the
            ' property of this same instance.
            Me.Extension = MyClass.Extension

        End Sub

        Public Sub New(prefix As String, extension As String)
            MyBase.New()
            Me.Prefix = prefix
            Me.Extension = extension
        End Sub

#End Region

#Region "Properties"

        Public Property Prefix() As String = String.Empty
        Public Property Extension() As String = String.Empty

#End Region

    End Class
End Namespace
