' Declares a Button subclass in the Controls namespace that adds no members.
Namespace Controls
  Public Class Button : Inherits Windows.Forms.Button


  End Class
End Namespace
