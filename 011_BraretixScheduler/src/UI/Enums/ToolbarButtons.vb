' One bit per toolbar place, so flags combine; FirstInGroup Or ToolBar gives 1 + 32 = 33.
Namespace UI.Enums
  <Flags()>
  Public Enum ToolbarButtons
    None = 0
    FirstInGroup = 1 << 0
    ApplicationMenu = 1 << 1
    QuickAccessToolbar = 1 << 2
    FooterToolbar = 1 << 3
    TabItemToolbar = 1 << 4 'To prevent multiple tab insertion
    ToolBar = 1 << 5
    MainMenu = 1 << 6
  End Enum
End Namespace
