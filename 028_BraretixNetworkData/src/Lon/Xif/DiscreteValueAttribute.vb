' Attribute that describes a discrete field through a list of allowed strings and a default
' string, with FieldType set to FieldDiscrete.
Namespace Lon.Xif
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class DiscreteValueAttribute
        Inherits DisplayNameAttribute

#Region "Constructors"

        Public Sub New(owner As Object, displayname As String, defaultvalue As String, ParamArray value As String())
            ' The owner also serves as the numeric value through CInt, so it must convert to an
            ' integer; otherwise the conversion throws.
            MyBase.New(owner, CInt(owner), displayname)
            Me.DefaultValue = defaultvalue
            Me.Value = value
            MyBase.FieldType = GetType(FieldDiscrete)
        End Sub

#End Region

#Region "Properties"

        Public Property DefaultValue As String

        ''' <summary>
        ''' Gets or sets the Value.
        ''' </summary>
        Public Property Value As String()

#End Region

    End Class
End Namespace
