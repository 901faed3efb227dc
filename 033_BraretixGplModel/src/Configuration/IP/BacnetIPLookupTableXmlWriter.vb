' Writes a BacnetIPLookupTable to XML on top of ComponentXmlWriter. The Entries property is
' intercepted, and each entry is written as its own child of the node through ObjectXmlHelper and
' this writer's WriterResolver, subject to the zero-entry cutoff in WriteEntriesToXmlNode. Any
' other property is left to ComponentXmlWriter.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Properties
Namespace Configuration.IP

    Public Class BacnetIPLookupTableXmlWriter

        Inherits ComponentXmlWriter

        Public Overloads Property ObjectToWrite() As BacnetIPLookupTable
            Get
                Return DirectCast(MyBase.ObjectToWrite, BacnetIPLookupTable)
            End Get
            Set(ByVal value As BacnetIPLookupTable)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPLookupTable).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode)
            Select Case True
                Case prop Is ObjectToWrite.Entries
                    WriteEntriesToXmlNode(node)

                Case Else
                    MyBase.WritePropertyToXmlNode(prop, node)

            End Select
        End Sub

        Private Sub WriteEntriesToXmlNode(ByVal node As XmlNode)
            ' The first entry with X = 0 and Y = 0 is written, and writing stops at the second.
            ' For (1,2), (0,0), (0,0), (5,5), only the first two entries are written.
            Dim zeroCell As Boolean = False

            ' Entries are visited in list order, so the cutoff depends on where the zero entries
            ' sit; an empty list writes no entries.
            For Each entry As BacnetIPLookupTableEntry In ObjectToWrite.Entries.Value
                'Write at least one Zero Entry
                If entry.XValue.Value = 0 AndAlso entry.YValue.Value = 0 Then
                    If zeroCell Then
                        Exit For
                    End If

                    zeroCell = True
                End If

                ' Each entry is passed to ObjectXmlHelper together with WriterResolver instead of
                ' being written inline here.
                ObjectXmlHelper.WriteToXmlNode(entry, node, WriterResolver)
            Next

        End Sub

    End Class

End Namespace
