' Link type attribute that adds a format string; FieldType stays FieldEnum as LinkTypeAttribute
' set it, because this constructor does not change it.
Namespace Lon.Xif
    ''' <summary>
    ''' Represents the display string attribute
    ''' </summary>
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class LinkTypeFormatedAttribute
        Inherits LinkTypeAttribute
#Region "Constructors"

        Public Sub New(owner As Object, displayname As String, typetolink As Type, format As String)
            MyBase.New(owner, displayname, typetolink)
            Me.Format = format
        End Sub

#End Region

#Region "Properties"

        Public Property Format() As String

#End Region


    End Class
End Namespace
