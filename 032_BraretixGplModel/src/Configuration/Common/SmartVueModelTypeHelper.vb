' Decides scene-configuration support for a model type number: if it names a SmartVueModelType
' member and the attribute lookup returns any entry, the first one's IsSupported decides;
' otherwise the type counts as supported.
Imports Braretix.Shared.Tools

Namespace Configuration.Common
Public NotInheritable Class SmartVueModelTypeHelper
    Private Sub New()
    End Sub

    Public Shared Function IsSmartVueModelTypeSupportsSceneConfiguration(modelType As Integer) As Boolean
        If Not String.IsNullOrEmpty([Enum].GetName(GetType(SmartVueModelType), modelType)) Then
            Dim memberAttributes = EnumTools.GetEnumMemberAttributes(Of SupportsSmartVueSceneConfigurationAttribute)(GetType(SmartVueModelType), modelType)

            If memberAttributes.Count > 0 Then
                Return memberAttributes(0).IsSupported
            End If
        End If
        Return True
    End Function
End Class
End Namespace
