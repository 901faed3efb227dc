' Resolves the fill color for a block from its category, checking configurable properties stored
' under this class's type before falling back to hard-coded colors. A property named after the
' category itself, such as "Comparator", takes precedence. Otherwise each category maps to a
' shared property key with its own default color. The class only exposes a shared method and
' cannot be instantiated.
#Region " Imports "

Imports Braretix.Core.DragNDrop
Imports Braretix.Network.Data.LoadPattern.Constants
Imports Braretix.Shared.Logging
Imports Braretix.Gpl.Model.Projects

Imports Braretix.Shared.Runtime

#End Region ' Imports

Namespace Shapes.Blocks

  ''' <summary>
  ''' Block Appearance Manager. Sets block color by category
  ''' </summary>
  '''     
  Public NotInheritable Class BlockAppearanceManager

#Region "Constructor"
    ''' <summary>
    ''' The private constructor keeps the class static-only, so callers always go through
    ''' GetBlockColor.
    ''' </summary>
    Private Sub New()
    End Sub
#End Region ' Constructor

#Region "Shared"
    ''' <summary>
    ''' Get block color according category or drawing settings
    ''' </summary>
    ''' <param name="category">block category</param>
    ''' <returns>color</returns>
    Public Shared Function GetBlockColor(category As BlockCategory) As Color
      ' The per-category override is checked first, so a property named exactly as the enum value
      ' wins over every shared key below.
      If CustomizablePropertyManager.Exists(GetType(BlockAppearanceManager), category.ToString()) Then
        ' The stored value is cast directly to Color, so an entry under this name must hold a
        ' Color.
        Return CType(CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), category.ToString()), Color)
      End If

      ' Several categories share one key but pass different defaults. For example, Comparator,
      ' Hvac, Logic, Math, SnvtConversion, Wireless and SmartSensor all use "Processed", and
      ' Comparator passes (243, 224, 70) while Math passes (162, 126, 94).
      Select Case category
        Case BlockCategory.Comparator
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Processed", Color.FromArgb(243, 224, 70))



        Case BlockCategory.Constant
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "ConstAndVariableNetwork", Color.FromArgb(238, 178, 28))

        Case BlockCategory.Custom
          ' Custom and General both use "Body" but default to gray (176, 177, 179) and green (45,
          ' 128, 93) respectively.
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Body", Color.FromArgb(176, 177, 179))

        Case BlockCategory.General
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Body", Color.FromArgb(45, 128, 93))

        Case BlockCategory.Hvac
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Processed", Color.FromArgb(176, 131, 216))

        Case BlockCategory.Input
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Primary", Color.FromArgb(55, 230, 5))

        Case BlockCategory.Logic
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Processed", Color.FromArgb(204, 218, 0))

        Case BlockCategory.Math
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Processed", Color.FromArgb(162, 126, 94))

        Case BlockCategory.Output
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "InteractiveMenu", Color.FromArgb(0, 149, 171))

        Case BlockCategory.Time
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Time", Color.FromArgb(193, 178, 137))

        Case BlockCategory.Variable
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "ConstAndVariableNetwork", Color.FromArgb(227, 96, 14))

        Case BlockCategory.NetworkVariableInput
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Primary", Color.FromArgb(170, 230, 115))

        Case BlockCategory.NetworkVariableOutput
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "InteractiveMenu", Color.FromArgb(152, 201, 254))

        Case BlockCategory.SnvtConversion
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Processed", Color.FromArgb(120, 120, 120))

        Case BlockCategory.Wireless
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Processed", Color.FromArgb(255, 64, 64))

        Case BlockCategory.SmartSensor
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Processed", Color.FromArgb(217, 117, 154))

        ' NotDefined also reads "Body", so it shares that key with Custom and General while
        ' passing its own default.
        Case BlockCategory.NotDefined
          Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Body", Color.FromArgb(130, 126, 211))

        ' VAV has no statement, so it exits the Select and reaches the generic fallback below, as
        ' does any category not listed.
        Case BlockCategory.VAV
      End Select
      ' The final fallback reads "Body" with Color.DarkGray as the default.
      Return CustomizablePropertyManager.GetPropertyValue(GetType(BlockAppearanceManager), "Body", Color.DarkGray)
    End Function
#End Region ' Shared
  End Class

End Namespace
