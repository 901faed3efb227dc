Namespace Xml

  ''' <summary>
  ''' Names of the XML attributes the object writers share.
  ''' </summary>
  Public NotInheritable Class Keywords

    Public Const ID As String = "id"
    Public Const NAME As String = "name"
    Public Const TYPE As String = "type"

    Private Sub New()
    End Sub

  End Class

End Namespace
