' Declares a Label subclass in the Controls namespace that adds no members.
Namespace Controls
  Public Class Label : Inherits Windows.Forms.Label

  End Class
End Namespace
