' Defines two snippet visibility values, Private as 0 and Public as 1.
Namespace Model

  Public Enum SnippetVisibility
    [Private] = 0
    [Public] = 1
  End Enum

End Namespace
