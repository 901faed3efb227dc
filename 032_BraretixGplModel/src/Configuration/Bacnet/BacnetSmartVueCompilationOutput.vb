' Creates the BACnet property objects used in SmartVue compilation output: strings named from the
' current string count, plus scene and register parameter properties.
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.Bacnet

    Public Class BacnetSmartVueCompilationOutput
        Inherits SmartVueCompilationOutput


#Region "Methods"

        Protected Overrides Function InternalCreateString(str As String) As Braretix.Shared.Properties.ObjectProperty
            ' Each name comes from the current count of Strings, for example String#0 when the
            ' collection is empty.
            Return New StringProperty(Me, "String#" & Strings.Count, 16) With {.Value = str}
        End Function


        Public Overrides Function CreateSceneParameters(name As String) As ISmartVueSceneParameters
            Return New SmartVueSceneProperty(Me, name)
        End Function

        Public Overrides Function CreateRegisterParameters(name As String) As ISmartVueRegisterParameters
            Return New SmartVueRegisterTypeProperty(Me, name)
        End Function

#End Region

    End Class

End Namespace
