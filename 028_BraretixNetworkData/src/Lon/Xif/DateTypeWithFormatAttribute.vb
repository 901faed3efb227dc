' Attribute that links an enum or field to a type and presents it as a date field, holding a
' format string and a template string. Both constructors set FieldType to FieldDate after the base
' constructor has set FieldEnum, and the second one also passes a default value through.
' IsVariable returns False.
Namespace Lon.Xif
    ''' <summary>
    ''' Represents the display string attribute
    ''' </summary>
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class DateTypeWithFormatAttribute
        Inherits LinkTypeAttribute

#Region "Constructors"

        Public Sub New(owner As Object, displayname As String, typetolink As Type, format As String, template As String)
            MyBase.New(owner, displayname, typetolink)
            Me.Format = format
            Me.Template = template
            ' This has to follow the base call, because LinkTypeAttribute assigns FieldEnum and
            ' this line replaces it with FieldDate.
            FieldType = GetType(FieldDate)
        End Sub

        Public Sub New(owner As Object, displayname As String, typetolink As Type, defaultvalue As Object, format As String, template As String)
            MyBase.New(owner, displayname, typetolink, defaultvalue)
            Me.Format = format
            Me.Template = template
            FieldType = GetType(FieldDate)
        End Sub

#End Region

#Region "Properties"

        Public Property Template As String
        Public Property Format As String

#End Region

#Region " Functions "

        'When it returns true, Networks -> NetworkSegments -> Devices -> Member -> Field
        ' when it returns false, Networks -> NetworkSegments -> Devices -> Device
        Public Overrides Function IsVariable() As Boolean
            Return False
        End Function

#End Region

    End Class
End Namespace
