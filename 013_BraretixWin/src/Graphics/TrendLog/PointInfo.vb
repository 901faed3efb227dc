' A labelled point tied to a Series, carrying a name, a description, the LogPoint it was made from
' and a separate target position. Its display text is the name alone, regardless of format.
Namespace Graphics.TrendLog
  Public Class PointInfo
    Inherits LogPoint

    #Region " Properties "

    Private m_Name As String

    Public Property Name As String
      Get
        Return Me.m_Name
      End Get
      Set(value As String)
        Me.m_Name = value
      End Set
    End Property

    Private m_Description As String

    Public Property Description As String
      Get
        Return Me.m_Description
      End Get
      Set(value As String)
        Me.m_Description = value
      End Set
    End Property

    Public Property Owner As Series

    Public Property Original As LogPoint

    Public Property TargetPoint As PointF

    #End Region

    #Region " Constructors "
    Public Sub New(ByVal owner As Series, ByVal x As Single, ByVal y As Single, ByVal name As String, ByVal description As String, ByVal original As LogPoint, ByVal targetPoint As PointF)
      MyBase.New(x, y)
      Me.Owner = owner
      Me.Name = name
      Me.Description = description
      Me.Original = original
      Me.TargetPoint = targetPoint
    End Sub
    #End Region

    #Region " Overriden Functions "
    Public Overrides Function CopyTo(x As Single, y As Single) As LogPoint
      ' The copy records this PointInfo as its Original rather than passing on this point's own
      ' Original, so repeated copies chain back through each copy.
      Return New PointInfo(Me.Owner, x, y, Me.Name, Me.Description, Me, TargetPoint)
    End Function

    Public Overrides Function GetDisplayName(format As String) As String
      Return Me.Name
    End Function

    Public Overrides Function ToString() As String
      ' The placeholders are swapped, so Name comes before Description.
      Return String.Format("{1} {0}", Me.Description, Me.Name)
    End Function
    #End Region
  End Class
End Namespace
