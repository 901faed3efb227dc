Namespace Shapes

  ' Help topic ids named by the blocks' ContextualHelp attributes. The help map numbers of the
  ' named topics are not known: they are 0, which opens the help file at its start, as for a shape
  ' with no ContextualHelp attribute. The html_page ids carry their number in their name.

  Public NotInheritable Class HelpId
    Public Const Absolute As Integer = 0
    Public Const AVERAGE As Integer = 0
    Public Const LIMIT As Integer = 0
    Public Const MAXIMUM As Integer = 0
    Public Const MINMAXAVERAGE As Integer = 0
    Public Const Minimum As Integer = 0
    Public Const MODULUS As Integer = 0
    Public Const Multiplexer As Integer = 0
  End Class

  Public NotInheritable Class CH
    Public NotInheritable Class Middleware
      Public Const ConstantEnum_N As Integer = 0
      Public Const ConstantNum_N As Integer = 0
      Public Const CustomBlock As Integer = 0
      Public Const Timer_N As Integer = 0
      Public Const VariableEnum_N As Integer = 0
      Public Const VariableNum_N As Integer = 0
    End Class
  End Class

  Public NotInheritable Class ContextualHelpIDs
    Public Const BacnetSmartButton As Integer = 0
    Public Const BacnetSmartVueConditionSelector As Integer = 0
    Public Const BacnetSmartVueRegisterSelector As Integer = 0
    Public Const LightOutput As Integer = 0
    Public Const SmartStages As Integer = 0
  End Class

  Public NotInheritable Class ContextualHelpTopicId
    Public Const ShortStackDiffPressure As Integer = 0
  End Class

  Public NotInheritable Class HelpTopics
    Public Const Min_Max_Time_Blocks As Integer = 0
  End Class

  Public NotInheritable Class Help
    Public NotInheritable Class Pages
      Public Const html_page425 As Integer = 425
      Public Const html_page479 As Integer = 479
      Public Const html_page851 As Integer = 851
      Public Const html_page1957 As Integer = 1957
    End Class
  End Class

End Namespace
