' Reads a profile's identifier and name from the ID and Name attributes and drops any failure
' silently.
Imports System.Xml


Namespace Network.Data.NLight
Public Class NLightProfileInfo
    Public Property Identifier As String
    Public Property Name() As String


    Public Sub ReadFromXmlNode(ByVal node As XmlNode)
        Try
            Dim identifierNode As XmlNode = node.SelectSingleNode("@ID")
            Dim nameNode As XmlNode = node.SelectSingleNode("@Name")

            If identifierNode IsNot Nothing Then
                Me.Identifier = identifierNode.InnerText
                ' One leading "{" and one trailing "}" are stripped independently, so "{ABC}" and
                ' "{ABC" both become "ABC".
                If Me.Identifier.StartsWith("{") Then
                    Me.Identifier = Me.Identifier.Remove(0, 1)
                End If
                If Me.Identifier.EndsWith("}") Then
                    Me.Identifier = Me.Identifier.Remove(Me.Identifier.Length - 1, 1)
                End If
            End If

            If nameNode IsNot Nothing Then
                Me.Name = nameNode.InnerText
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
