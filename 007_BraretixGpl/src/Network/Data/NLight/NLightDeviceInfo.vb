' Fills one device's model, identifier, port and label from a device element's attributes and
' children. Any failure is ignored, so a partly read device is still kept by the caller.
Imports System.Xml


Namespace Network.Data.NLight
Public Class NLightDeviceInfo
    Public Property Port As Integer
    Public Property Identifier As String
    Public Property Model As String
    Public Property Label() As String

    Public Sub ReadFromXmlNode(ByVal node As XmlNode)
        Try
            Dim typeNode As XmlNode = node.SelectSingleNode("@Model")
            Dim identifierNode As XmlNode = node.SelectSingleNode("@ID")
            Dim portNode As XmlNode = node.SelectSingleNode("Parent/@Port")
            Dim labelNode As XmlNode = node.SelectSingleNode("Label")

            ' An empty Model attribute becomes "Unknown", while a missing one leaves Model as it
            ' was.
            If typeNode IsNot Nothing Then
                If Not String.IsNullOrEmpty(typeNode.InnerText) Then
                    Me.Model = typeNode.InnerText
                Else
                    Me.Model = "Unknown"
                End If
            End If

            If identifierNode IsNot Nothing Then
                Me.Identifier = identifierNode.InnerText
            End If

            Dim portValue As Integer
            ' The port comes from the Port attribute of the Parent child and is set only if it
            ' parses as an integer; otherwise it stays 0 on a new object.
            If portNode IsNot Nothing AndAlso Integer.TryParse(portNode.InnerText, portValue) Then
                Me.Port = portValue
            End If

            If labelNode IsNot Nothing Then
                Me.Label = labelNode.InnerText
            End If

        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
