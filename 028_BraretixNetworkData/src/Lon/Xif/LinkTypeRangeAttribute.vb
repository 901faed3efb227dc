' Link type attribute for a value bounded by a minimum and a maximum, presented as a FieldRange.
' The four constructors cover each combination of an explicit or owner-derived numeric value with
' or without a default. Each one stores the bounds and then replaces the FieldEnum chosen by
' LinkTypeAttribute with FieldRange.
Namespace Lon.Xif
    ''' <summary>
    ''' Represents the display string attribute
    ''' </summary>
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class LinkTypeRangeAttribute
        Inherits LinkTypeAttribute

#Region "Constructors"
        Public Sub New(owner As Object, numericvalue As Integer, displayname As String, typetolink As Type, minvalue As Double, maxvalue As Double)
            MyBase.New(owner, numericvalue, displayname, typetolink)
            Me.MinValue = minvalue
            Me.MaxValue = maxvalue
            ' This assignment must follow the base call, which has just set FieldEnum.
            MyBase.FieldType = GetType(FieldRange)
        End Sub

        Public Sub New(owner As Object, displayname As String, typetolink As Type, minvalue As Double, maxvalue As Double)
            MyBase.New(owner, displayname, typetolink)
            Me.MinValue = minvalue
            Me.MaxValue = maxvalue
            MyBase.FieldType = GetType(FieldRange)
        End Sub

        Public Sub New(owner As Object, numericvalue As Integer, displayname As String, typetolink As Type, minvalue As Double, maxvalue As Double, defaultvalue As Double)
            ' The Double default is stored in the base's Object-typed DefaultValue, so readers get
            ' it back boxed as a Double.
            MyBase.New(owner, numericvalue, displayname, typetolink, defaultvalue)
            Me.MinValue = minvalue
            Me.MaxValue = maxvalue
            MyBase.FieldType = GetType(FieldRange)
        End Sub

        Public Sub New(owner As Object, displayname As String, typetolink As Type, minvalue As Double, maxvalue As Double, defaultvalue As Double)
            MyBase.New(owner, displayname, typetolink, defaultvalue)
            Me.MinValue = minvalue
            Me.MaxValue = maxvalue
            MyBase.FieldType = GetType(FieldRange)
        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Stored exactly as given, and MaxValue is stored the same way.
        ''' </summary>
        Public Property MinValue As Double

        Public Property MaxValue As Double
#End Region

    End Class
End Namespace
