' Defines an attribute for enums and fields that extends DisplayNameAttribute with a maximum
' string length and an optional default string, and each constructor records FieldString as the
' field type.
Namespace Lon.Xif
    ''' <summary>
    ''' Enum and Field are separate flag bits, so adding them gives the same mask as combining them
    ''' with Or.
    ''' </summary>
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class StringValueAttribute
        Inherits DisplayNameAttribute

#Region "Constructors"

        Public Sub New(owner As Object, displayname As String)
            MyBase.New(owner, displayname)
            ' The default maximum length is Int16.MaxValue (32767).
            Me.MaxLength = Int16.MaxValue
            Me.FieldType = GetType(FieldString)
        End Sub

        ''' <summary>
        ''' The given maximum length is stored as is, with no range check.
        ''' </summary>
        Public Sub New(owner As Object, displayname As String, maxLength As Integer)
            MyBase.New(owner, displayname)
            Me.MaxLength = maxLength
            Me.FieldType = GetType(FieldString)
        End Sub

        Public Sub New(owner As Object, displayname As String, maxLength As Integer, defaultValue As String)
            MyBase.New(owner, displayname)
            Me.MaxLength = maxLength
            Me.FieldType = GetType(FieldString)
            ' DefaultValue is set only by this overload and is Nothing otherwise.
            Me.DefaultValue = defaultValue
        End Sub

#End Region

#Region "Properties"

        Public Property DefaultValue As String

        Public Property MaxLength As Integer

#End Region

    End Class
End Namespace
