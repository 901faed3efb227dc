Imports System.IO
Imports System.Runtime.Serialization
Imports System.Xml

Imports Braretix.Shared.Tools

Namespace Serialization.Xml

    ''' <summary>
    ''' Writer for values whose data can be stored either inline in the node or as a separate
    ''' archive entry that the node points to with "include".
    ''' </summary>
    Public MustInherit Class ObjectWriteInfoOuterable
        Inherits ObjectWriteInfo


#Region "Properties"

        ''' <summary>
        ''' Indicates if the data of the object must be save in a outer entry.
        ''' </summary>
        Public Property IsOuterable As Boolean

        ''' <summary>
        ''' Name of outer entry.
        ''' </summary>
        Public Property OuterEntryName As String

#End Region


#Region "Constructors"

        ''' <summary>
        '''     Initializes a new instance of type <see cref="ObjectWriteInfoOuterable" />.
        ''' </summary>
        ''' <param name="entryName"> Name of the entry. </param>
        ''' <param name="entryObjectType"> Type of value. </param>
        ''' <param name="entryValue"> Raw value. </param>
        Protected Sub New(entryName As String, entryObjectType As Type, entryValue As Object)
            MyBase.New(entryName, entryObjectType, entryValue)
        End Sub

        ''' <summary>
        '''     Initializes a new instance of type <see cref="ObjectWriteInfoOuterable" />.
        ''' </summary>
        ''' <param name="entry"> Contains information about entry. </param>
        Protected Sub New(entry As SerializationEntry)
            Me.New(entry.Name, entry.ObjectType, entry.Value)
            Me.Entry = entry
        End Sub

#End Region


#Region "Methods"

        ''' <summary>
        '''     Writes the current object.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="currentNode"> Current parent node. </param>
        ''' <param name="context"> Context information about the current element. </param>
        Public Overrides Sub Write(writer As ObjectWriter, currentNode As XmlNode, context As ArrayContext)
            ' A non-null context means the value is an array item. Items are all named "v". Only
            ' untyped arrays repeat the element type on each item.
            Dim nodeName As String = If(context IsNot Nothing, "v", Name)
            Dim newNode As XmlElement = writer.Document.CreateElement(nodeName)
            If context IsNot Nothing AndAlso Not context.IsArrayTyped Then
                MyBase.WriteElementType(writer, newNode, ObjectType)
            End If
            ' Data goes outside only when the writer has an OuterEntries list and the factory
            ' marked this value as outerable. Otherwise it stays inline.
            If writer.SupportOuterEntries AndAlso IsOuterable Then

                ' The name is made unique before it is stored in "include", so the attribute and
                ' the archive entry always refer to the same name.
                OuterEntryName = writer.MakeUniqueOuterEntryName(OuterEntryName)

                newNode.SetAttribute("include", OuterEntryName)
                newNode.InnerText = String.Empty

                ' The node stays empty. The bytes exist only in the added entry.
                writer.OuterEntries.Add(New ZipEntry(OuterEntryName, New MemoryStream(GetOuterData())))
            Else

                WriteInnerData(writer, newNode, context)
            End If

            currentNode.AppendChild(newNode)
            ' Called after AppendChild, so overrides see the node already in the document.
            OnNewNodeAppended(writer, newNode)
        End Sub

        ''' <summary>
        '''     Writes data in inner section.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="currentNode"> Created xml node that must be filled with the data . </param>
        ''' <param name="context"> Context information about the current element. </param>
        Protected MustOverride Sub WriteInnerData(writer As ObjectWriter, currentNode As XmlNode, context As ArrayContext)

        ''' <summary>
        '''     Gets data raw to save in an outer entry.
        ''' </summary>
        ''' <returns> Array of bytes to save to outer stream. </returns>
        Protected MustOverride Function GetOuterData() As Byte()

        ''' <summary>
        '''     Called when a new node is appended to the document.
        ''' </summary>
        ''' <param name="writer"> Xml writer. </param>
        ''' <param name="newNode"> New node created and already added to the document. </param>
        Protected Overridable Sub OnNewNodeAppended(writer As ObjectWriter, newNode As XmlElement)
        End Sub

#End Region

    End Class

End Namespace
