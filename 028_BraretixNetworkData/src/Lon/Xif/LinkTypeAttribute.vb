' Base for attributes that tie an enum or field to another type, stored as LinkedType, with an
' optional default value. Each constructor sets FieldType to FieldEnum. Derived attributes that
' present their value differently assign their own FieldType after calling these constructors. The
' overloads differ in whether the caller passes the numeric value or DisplayNameAttribute derives
' it from the owner.
Namespace Lon.Xif
    ''' <summary>
    ''' Represents the display string attribute
    ''' </summary>
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class LinkTypeAttribute
        Inherits DisplayNameAttribute

#Region "Constructors"

        Public Sub New(owner As Object, numericvalue As Integer, displayname As String, typetolink As Type)
            MyBase.New(owner, numericvalue, displayname)
            Me.LinkedType = typetolink
            Me.FieldType = GetType(FieldEnum)
        End Sub

        Public Sub New(owner As Object, numericvalue As Integer, displayname As String, typetolink As Type, defaultvalue As Object)
            MyBase.New(owner, numericvalue, displayname)
            Me.LinkedType = typetolink
            Me.DefaultValue = defaultvalue
            Me.FieldType = GetType(FieldEnum)
        End Sub

        ''' <summary>
        ''' Passes no numeric value, so the base sets NumericValue from the owner only when the
        ''' owner is numeric.
        ''' </summary>
        Public Sub New(owner As Object, displayname As String, typetolink As Type)
            MyBase.New(owner, displayname)
            Me.LinkedType = typetolink
            Me.FieldType = GetType(FieldEnum)
        End Sub

        Public Sub New(owner As Object, displayname As String, typetolink As Type, defaultvalue As Object)
            MyBase.New(owner, displayname)
            Me.LinkedType = typetolink
            Me.DefaultValue = defaultvalue
            Me.FieldType = GetType(FieldEnum)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Holds Nothing when one of the constructors without a default value was used.
        ''' </summary>
        Public Property DefaultValue As Object

        Public Property LinkedType As Type

#End Region


    End Class
End Namespace
