Imports System.Drawing
Imports System.IO
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Documents.LayoutTree
    ''' <summary>
    ''' The layout's banner: holds the banner image, which is saved beside the layout as an image
    ''' file named after the node id. It accepts no children.
    ''' </summary>
    <XmlElementName("BannerNode")>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class DefaultLayoutBannerNode
        Inherits GenericLayoutNode
        Implements IDefaultLayoutFileEntrySupport

        Private m_Image As Image

        ''' <summary>
        ''' The banner image; Nothing when the layout shows the default logo.
        ''' </summary>
        Public Property Image As Image
            Get
                Return m_Image
            End Get
            Set(value As Image)
                m_Image = value
            End Set
        End Property

        Public Sub New()
            Me.New("Banner")
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Overrides Sub OnChildInserting(sender As Object, e As CancelPowerListEventArgs(Of IDefaultLayoutTreeNode))
            Throw New InvalidTreeNodeException(Of IDefaultLayoutTreeNode)(e.Element, "Not supported child node type.")
        End Sub

        Public Function ProvideDefaultLayoutFileEntries() As List(Of IDefaultLayoutFileEntry) Implements IDefaultLayoutFileEntrySupport.ProvideDefaultLayoutFileEntries
            Dim entries As New List(Of IDefaultLayoutFileEntry)
            If m_Image IsNot Nothing Then
                ' The first extension of the image's own format, e.g. ".PNG" or ".JPG".
                Dim extension As String = GetFilenameExtension(m_Image.RawFormat).Split(";"c)(0).ToLowerInvariant()
                entries.Add(New DefaultLayoutTree.FileEntry(Id.Value & extension, ImageToByteArray(m_Image)))
            End If
            Return entries
        End Function

        Public Sub RestoreDefaultLayoutFileEntries(fileEntries As List(Of IDefaultLayoutFileEntry)) Implements IDefaultLayoutFileEntrySupport.RestoreDefaultLayoutFileEntries
            Dim entry As IDefaultLayoutFileEntry = fileEntries.FirstOrDefault(Function(e) Path.GetFileNameWithoutExtension(e.FilePath) = Id.Value)
            m_Image = If(entry Is Nothing, Nothing, Image.FromStream(New MemoryStream(entry.Data)))
        End Sub
    End Class
End Namespace
