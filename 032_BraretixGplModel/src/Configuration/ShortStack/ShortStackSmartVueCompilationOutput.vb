' Supplies ShortStack-specific pieces for SmartVue compilation output: size-16 string properties
' named by position, plus scene and register parameters built as properties owned by this output.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Info

Namespace Configuration.ShortStack

Public Class ShortStackSmartVueCompilationOutput
Inherits SmartVueCompilationOutput

  Public Sub New()
    MyBase.New()
  End Sub

  Protected Overrides Function InternalCreateString(str As String) As ObjectProperty
    ' The name uses the current Strings count, e.g. "String#3" when three strings exist.
    Dim prop = New StringProperty(Me, "String#" & Strings.Count, 16)
    prop.Value = str
    Return prop
  End Function

  Public Overrides Function CreateSceneParameters(name As String) As ISmartVueSceneParameters
    Return New SmartVueSceneProperty(Me, name)
  End Function

  Public Overrides Function CreateRegisterParameters(name As String) As ISmartVueRegisterParameters
    Return New SmartVueRegisterTypeProperty(Me, name)
  End Function
End Class

End Namespace
