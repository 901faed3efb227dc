' Abstract base for the layout tree nodes. It gives each node an Id property filled with a new
' GUID during property initialization. Its constructor hooks the child collection's Inserting
' event to the abstract OnChildInserting, so each subclass decides which children it accepts. It
' supplies defaults that subclasses override: no image, Name as the display name, no insertable
' children and no integrity work. Parts of IDefaultLayoutTreeNode are implemented through private
' members, so the interface exposes the plain Id string and the image.
Imports Braretix.Gpl.UI
Imports Braretix.Shared.Properties
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace Documents.LayoutTree
    Public MustInherit Class GenericLayoutNode
        Inherits TreeNodeComponent(Of IDefaultLayoutTreeNode)
        Implements IDefaultLayoutTreeNode

        ''' <summary>
        ''' The image is saved in its own RawFormat rather than being re-encoded into a fixed
        ''' format.
        ''' </summary>
        Protected Shared Function ImageToByteArray(imageIn As System.Drawing.Image) As Byte()
            Using ms As New System.IO.MemoryStream()
                imageIn.Save(ms, imageIn.RawFormat)
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' Finds the GDI+ encoder whose FormatID equals the format's Guid and strips the asterisks
        ''' from its extension pattern. Example: "*.PNG" becomes ".PNG". If no encoder matches,
        ''' FirstOrDefault returns Nothing and reading FilenameExtension throws
        ''' NullReferenceException.
        ''' </summary>
        Protected Shared Function GetFilenameExtension(format As ImageFormat) As String
            Return ImageCodecInfo.
                    GetImageEncoders().
                    FirstOrDefault(Function(x) x.FormatID = format.Guid).
                    FilenameExtension.
                    Replace("*", "")
        End Function

        Public Shadows ReadOnly Property Tree As DefaultLayoutTree
            Get
                ' The cast throws if the base tree is not a DefaultLayoutTree. A Nothing tree
                ' passes through as Nothing.
                Return DirectCast(MyBase.Tree, DefaultLayoutTree)
            End Get
        End Property

        Public Overrides ReadOnly Property ChildNodes As Braretix.Shared.Collections.ITreeNodeCollection(Of IDefaultLayoutTreeNode)
            Get
                Return MyBase.ChildNodes
            End Get
        End Property

        ''' <summary>
        ''' Get the node id.
        ''' </summary>
        Private ReadOnly Property NodeId As String Implements IDefaultLayoutTreeNode.Id
            Get
                ' This gives the interface the raw string, while the class's public face is the
                ' typed Id property.
                Return Me.Id.Value
            End Get
        End Property

        ''' <summary>
        ''' Gets the layout component id.
        ''' </summary>
        Public ReadOnly Property Id As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("Id"), GenericProperty(Of String))
            End Get
        End Property

        Public Sub New(name As String)
            ' Name is set after the base constructor has run.
            Me.Name.Value = name
            ' Every subclass's OnChildInserting therefore sees each child before it enters the
            ' collection.
            AddHandler ChildNodesProp.Value.Inserting, AddressOf OnChildInserting
        End Sub

        Protected MustOverride Sub OnChildInserting(sender As Object, e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of IDefaultLayoutTreeNode))
        Protected Overridable ReadOnly Property ImageName As String
            Get
                ' An empty name makes GetImage return Nothing.
                Return String.Empty
            End Get
        End Property

        Protected Overridable ReadOnly Property DisplayName As String Implements IDefaultLayoutTreeNode.DisplayName
            Get
                Return Name.Value
            End Get
        End Property

        ''' <summary>
        ''' Initializes the properties.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of String)(Me, "Id"))

            ' Format "N" yields 32 hex digits without hyphens, so each new node starts with a
            ' fresh Id.
            Id.Value = Guid.NewGuid().ToString("N")
        End Sub

        Public Overridable Function CanInsertChildNode(childToInsert As IDefaultLayoutTreeNode) As Boolean
            ' By default a node accepts no children. Subclasses override this to allow specific
            ' types.
            Return False
        End Function

        ''' <summary>
        ''' This base version does nothing. Subclasses override it to add the default children they
        ''' require.
        ''' </summary>
        Public Overridable Sub EnsureIntegrity() Implements IDefaultLayoutTreeNode.EnsureIntegrity
        End Sub

        Private Function GetImage() As Bitmap Implements IDefaultLayoutTreeNode.GetImage
            ' Returns Nothing for a Nothing or empty ImageName without calling the application
            ' image lookup.
            If String.IsNullOrEmpty(ImageName) Then
                Return Nothing
            End If

            Return GplApplication.GetApplicationImage(ImageName)
        End Function

    End Class
End Namespace
