' Collects each direct Extension child of the component's node into Extensions, in document order,
' and looks up an extension's name by its numeric type.
Namespace Platforms.Common.DeviceTemplates
Public Class DeviceInformationComponent
    Inherits DeviceTemplateComponent

    Public ReadOnly Property Extensions As New List(Of DeviceInformationExtension)

    Public Sub New(ByVal node As System.Xml.XmlNode, ByVal template As DeviceTemplate)
        MyBase.New(node, template)

        For Each extensionNode As System.Xml.XmlNode In node.SelectNodes("child::Extension")
            Extensions.Add(New DeviceInformationExtension(extensionNode, template))
        Next
    End Sub

    ''' <summary>
    ''' Returns the first match's name, or Nothing when no extension has that type.
    ''' </summary>
    Public Function GetExtensionNameByType(type As Integer) As String
        For Each ext As DeviceInformationExtension In Extensions
            If (ext.Type = type) Then
                Return ext.Name
            End If
        Next
        Return Nothing
    End Function
End Class
End Namespace
