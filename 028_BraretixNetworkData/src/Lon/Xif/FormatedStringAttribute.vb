Namespace Lon.Xif
    ''' <summary>
    ''' Represents the display string attribute
    ''' </summary>
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class FormatedStringAttribute
        Inherits LinkTypeAttribute

#Region "Constructors"

        Public Sub New(owner As Object, displayname As String, typetolink As Type, defaultvalue As Object, format As String)
            MyBase.New(owner, displayname, typetolink, defaultvalue)
            ' FieldFormatedString replaces the FieldEnum set by LinkTypeAttribute.
            Me.FieldType = GetType(FieldFormatedString)
            Me.Format = format

        End Sub

#End Region

#Region "Properties"

        Public Property Format As String

#End Region

#Region " Methods "

        'When it returns true, Networks -> NetworkSegments -> Devices -> Member -> Field
        ' when it returns false, Networks -> NetworkSegments -> Devices -> Device
        Public Overrides Function IsVariable() As Boolean
            ' Unlike the base class, this returns False.
            Return False
        End Function

#End Region

    End Class
End Namespace
