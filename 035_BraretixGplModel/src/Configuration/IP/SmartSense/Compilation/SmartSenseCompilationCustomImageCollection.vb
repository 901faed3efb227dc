' Keeps the list of custom images a SmartSense compilation uses. Each entry wraps one
' SmartSenseCustomImage and records which module resources need it. AddImage is the usual way in:
' it looks up an entry by the image's Index and either adds the module to that entry or creates a
' new one, so one image index yields at most one entry. Lookups by image match on object identity,
' while Add and AddImage match on Index. In XML the collection becomes a CustomImages element
' whose entries are ranked by image Index, and each entry is written as its underlying image only.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Layout
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.Linq
Imports System.Xml

Namespace Configuration.IP.SmartSense.Compilation

    <XmlElementName("CustomImages")>
    <ObjectXmlWriter(GetType(SmartSenseCompilationCustomImageCollectionXmlWriter))>
    Public Class SmartSenseCompilationCustomImageCollection : Implements ICollection(Of SmartSenseCompilationCustomImage)
        Implements IWritableObject

        ''' <summary>
        ''' Backing store in insertion order; Count, CopyTo and enumeration all read it directly.
        ''' </summary>
        Private m_Elements As New List(Of SmartSenseCompilationCustomImage)


        Public ReadOnly Property Count As Integer Implements ICollection(Of SmartSenseCompilationCustomImage).Count
            Get
                Return m_Elements.Count
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of SmartSenseCompilationCustomImage).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Sub Add(element As SmartSenseCompilationCustomImage) Implements ICollection(Of SmartSenseCompilationCustomImage).Add
            If element Is Nothing Then
                Throw New ArgumentNullException("element", "Collection element cannot be null")
            End If

            ' Image not added yet
            If Not Contains(element) Then
                ' Verify that no image with the same index has already been added to the
                ' collection
                Dim cImage = m_Elements.FirstOrDefault(Function(i) i.Image.Index = element.Image.Index)
                ' A second, distinct entry whose image has the same Index is rejected, not merged,
                ' while re-adding the very same instance is silently ignored. AddImage is the path
                ' that merges.
                If cImage IsNot Nothing AndAlso Not cImage Is element Then
                    Throw New InvalidOperationException("Invalid compilation image duplicate.")
                End If

                m_Elements.Add(element)
            End If
        End Sub

        ''' <summary>
        ''' Merges by image Index. If images A and B both have Index 4, calling with A for module M1
        ''' and then with B for M2 returns the same entry, which now holds M1 and M2 and still wraps
        ''' A.
        ''' </summary>
        Public Function AddImage(customImage As SmartSenseCustomImage, [module] As SmartSenseModuleResource) As SmartSenseCompilationCustomImage
            Dim cImage = m_Elements.FirstOrDefault(Function(i) i.Image.Index = customImage.Index)
            If cImage IsNot Nothing Then
                cImage.Modules.Add([module])
                Return cImage
            Else
                Dim img = New SmartSenseCompilationCustomImage(customImage)
                img.Modules.Add([module])
                m_Elements.Add(img)
                Return img
            End If
        End Function

        Public Sub Clear() Implements ICollection(Of SmartSenseCompilationCustomImage).Clear
            m_Elements.Clear()
        End Sub

        Public Function Remove(element As SmartSenseCompilationCustomImage) As Boolean Implements ICollection(Of SmartSenseCompilationCustomImage).Remove
            Return m_elements.Remove(element)
        End Function

        Public Function Contains(element As SmartSenseCompilationCustomImage) As Boolean Implements ICollection(Of SmartSenseCompilationCustomImage).Contains
            Return m_elements.Contains(element)
        End Function

        ''' <summary>
        ''' Gets the compilation image from the given image
        ''' </summary>
        Public Function GetCompilationImage(image As SmartSenseCustomImage) As SmartSenseCompilationCustomImage
            If image Is Nothing Then
                Return Nothing
            End If
            ' Matches by reference, so a different SmartSenseCustomImage object with the same
            ' Index finds nothing here, even though AddImage would have merged it.
            Return m_Elements.FirstOrDefault(Function(e) e.Image Is image)
        End Function

        Public Function GetModuleCompilationImages([module] As SmartSenseModuleResource) As List(Of SmartSenseCompilationCustomImage)
            ' Builds a new list on each call; a module used by no image gives an empty list.
            Return m_elements.Where(Function(e) e.Modules.Contains([module])).ToList()
        End Function

        Public Function GetCompilationImageIndex(image As SmartSenseCustomImage) As Integer
            Dim CImage = GetCompilationImage(image)
            If CImage Is Nothing Then Return -1
            ' Returns the entry's own Index, not the wrapped image's Index; -1 means the image has
            ' no entry, including when image is Nothing.
            Return CImage.Index
        End Function

        Public Sub CopyTo(array As SmartSenseCompilationCustomImage(), arrayIndex As Integer) Implements ICollection(Of SmartSenseCompilationCustomImage).CopyTo
            m_Elements.CopyTo(array, arrayIndex)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of SmartSenseCompilationCustomImage) Implements IEnumerable(Of SmartSenseCompilationCustomImage).GetEnumerator
            Return m_Elements.GetEnumerator()
        End Function

        Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return m_Elements.GetEnumerator()
        End Function


    End Class

    Public Class SmartSenseCompilationCustomImageCollectionXmlWriter : Inherits GenericCollectionXmlWriter(Of SmartSenseCompilationCustomImage)

        Protected Overrides ReadOnly Property ComparisonPredicate As Comparison(Of SmartSenseCompilationCustomImage)
            Get
                ' Compares by the wrapped image's Index. For example, entries for indexes 2 and 9
                ' give a negative result, so 2 ranks first.
                Return Function(item1 As SmartSenseCompilationCustomImage, item2 As SmartSenseCompilationCustomImage) item1.Image.Index.CompareTo(item2.Image.Index)
            End Get
        End Property

    End Class

    Public Class SmartSenseCompilationCustomImageXmlWriter : Inherits SmartSenseObjectGenericXmlWriter(Of SmartSenseCompilationCustomImage)

        Protected Overrides Function InternalWriteToXmlNode(node As XmlNode, createContainerNode As Boolean) As XmlNode
            Return ObjectXmlHelper.WriteToXmlNode(ObjectToWrite.Image, node, createContainerNode)
        End Function
    End Class

End Namespace
