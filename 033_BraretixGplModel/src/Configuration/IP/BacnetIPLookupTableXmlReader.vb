' Reads BacnetIPLookupTable objects, filling the Entries property from Entry child elements into
' the existing entry objects and passing all other properties to ComponentXmlReader.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    Public Class BacnetIPLookupTableXmlReader

        Inherits ComponentXmlReader

        Public Overloads Property ObjectToRead() As BacnetIPLookupTable
            Get
                Return DirectCast(MyBase.ObjectToRead, BacnetIPLookupTable)
            End Get
            Set(ByVal value As BacnetIPLookupTable)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPLookupTable).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromXmlNode(ByVal prop As ObjectProperty, ByVal parentNode As XmlNode)
            Select Case True

                Case prop Is ObjectToRead.Entries
                    ReadEntriesFromXmlNode(parentNode)

                Case Else
                    MyBase.ReadPropertyFromXmlNode(prop, parentNode)
            End Select
        End Sub

        Private Sub ReadEntriesFromXmlNode(ByVal parentNode As XmlNode)
            ' Only direct Entry children of the parent node are selected; with none, the loop is
            ' skipped and the reset receives 0.
            Dim cellNodes As XmlNodeList = parentNode.SelectNodes("Entry")

            ' Entries are matched by position and never added. With 5 existing entries and 3 Entry
            ' elements, entries 0 to 2 are read and ResetValuesFromIndex receives 3. With 7
            ' elements, only the first 5 are read and it receives 7.
            For cellIndex As Integer = 0 To cellNodes.Count - 1
                Dim node As XmlNode = cellNodes(cellIndex)
                If cellIndex >= ObjectToRead.Entries.Value.Count Then
                    Exit For
                End If

                ObjectXmlHelper.ReadFromXmlNode(ObjectToRead.Entries.Value(cellIndex), node, ReaderResolver)
            Next cellIndex

            ObjectToRead.ResetValuesFromIndex(cellNodes.Count)
        End Sub

    End Class

End Namespace
