' Identifies which main context menu applies: drawing or project.
Imports System
Imports Infragistics.Win.UltraWinTree

Namespace Forms
Public Enum MainContextMenu
    Drawing = 1
    Project = 2
End Enum
End Namespace
