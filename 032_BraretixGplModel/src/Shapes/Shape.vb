' Shape is the base for every drawable element of a document: it keeps the bounds rectangle, a
' name, the owning document and a lazily built collection of named ShapeProperty values. In this
' class, Location, Size, Width, Height, Top and Left all funnel into the Bounds setter, which
' checks the width and raises PropertyChanged. Value changes of any owned ShapeProperty come back
' through NotifyPropertyChanged and are raised again as shape-level events. Custom serialization
' writes a version, the document, the bounds as text and a property bag, and reads them back in
' the same shape. GetImage keeps one image per runtime type in a shared cache, and ShapeCollection
' lists shapes with block filtering and location sorting.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Shared.ComponentModel
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Braretix.Shared
Imports System.ComponentModel.Design
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Configuration
Imports Newtonsoft.Json
Imports Braretix.Shared.CS

Namespace Shapes
  ''' <summary>
  ''' Base class to implement a shape.
  ''' </summary>
  <Serializable()> _
  <TypeConverter(GetType(ObjectConverter))> _
  <DefaultProperty("Name")> _
  Public MustInherit Class Shape
    Inherits SerializableObject
    Implements INotifyPropertyChanged
    Implements ICloneable
    Implements IComponent
    Implements IGraphicalObject
    Implements ICustomTypeDescriptor
    Implements IRemovable

    ''' <summary>
    ''' Joins the document name and the shape name in NamePath, for example "Main" and "Pump1" give
    ''' "Main/Pump1".
    ''' </summary>
    Public Const NamePathSeparator As String = "/"

    ''' <summary>
    ''' Excluded from field serialization because GetObjectData writes it by hand as the "Bds" text
    ''' and SetObjectData parses it back.
    ''' </summary>
    <NonSerialized()> _
    Private m_Bounds As Rectangle

    ''' <summary>
    ''' May be empty, in which case the Name getter falls back to ProgrammaticName.
    ''' </summary>
    <XmlElementNameAttribute("Name")> _
    Private m_Name As String

    <NonSerialized()> _
    Private m_Document As IDrawingDocument

    <NonSerialized()> _
    Private m_Tag As Object

    ''' <summary>
    ''' Each shape owns its site from construction, so the IComponent.Site getter always has one to
    ''' return.
    ''' </summary>
    <NonSerialized()> _
    Private m_Site As New ShapeSite(Me)

    ''' <summary>
    ''' Stays Nothing until the Properties getter first runs; CopyShapeProperties and GetObjectData
    ''' test the field rather than the property so they do not force the collection into existence.
    ''' </summary>
    <NonSerialized()> _
    Private m_Properties As ShapePropertyCollection

    ''' <summary>
    ''' Shared by every shape and keyed by runtime type, so all shapes of one class get the same
    ''' Image object from GetImage(True).
    ''' </summary>
    Private Shared _ImageCache As New Dictionary(Of Type, Image)()

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Private Event Disposed As EventHandler Implements IComponent.Disposed

    <Browsable(False)> _
    Public MustOverride ReadOnly Property ProgrammaticName As String

    ''' <summary>
    ''' Returns the location of the shape.
    ''' </summary>
    ''' <remarks>
    ''' Do not call this property inside the Paint method to get the location of the shape. Instead, please call the base paint
    ''' method with the destination bounds.
    ''' </remarks>
    <DCDescription("Shape_Location_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Layout")> _
    Public Overridable Property Location As Point Implements IGraphicalObject.Location
      Get
        Return m_Bounds.Location
      End Get
      Set(ByVal value As Point)
        ' Only a real move rebuilds the rectangle; it keeps the current size and goes through
        ' Bounds so the width check and the change event apply.
        If m_Bounds.Location <> value Then
          Bounds = New Rectangle(value, m_Bounds.Size)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Returns the size of the shape.
    ''' </summary>
    ''' <remarks>
    ''' Do not call this property inside the Paint method to get the Size of the shape. Instead, please call the base paint
    ''' method with the destination bounds.
    ''' </remarks>
    <DCDescription("Shape_Size_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Layout")> _
    Public Overridable Property Size As Size
      Get
        Return m_Bounds.Size
      End Get
      Set(ByVal value As Size)
        ' Keeps the current location and assigns through Bounds, so a width outside the allowed
        ' range is rejected there.
        If m_Bounds.Size <> value Then
          Bounds = New Rectangle(m_Bounds.Location, value)
        End If
      End Set
    End Property

    <Browsable(False)> _
    Public Overridable Property Bounds As Rectangle Implements IGraphicalObject.Bounds
      Get
        Return m_Bounds
      End Get
      Set(ByVal value As Rectangle)
        ' The width must lie between 10 and 5000 inclusive, and the height is not checked. Because
        ' this test runs before the equality test, even assigning the current rectangle throws if
        ' its width is out of range.
        If value.Width < 10 OrElse value.Width > 5000 Then Throw New ArgumentException(String.Format(My.Resources.Model_Strings.Shape_Bounds_WidthError, 10, 5000))
        ' The event fires only on a real change and carries both rectangles; ResetBounds and
        ' SetObjectData write m_Bounds directly and raise nothing.
        If m_Bounds <> value Then
          Dim oldValue As Rectangle = m_Bounds
          m_Bounds = value
          OnPropertyChanged(New PropertyChangedEventArgs(Me, "Bounds", oldValue, m_Bounds))
        End If
      End Set
    End Property

    <DCDescription("Shape_Description_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <DefaultValue("")> _
    <Editor(GetType(MultilineStringEditor), GetType(UITypeEditor))> _
    Public Overridable Property Description As String
      Get
        ' Backed by the "Description" ShapeProperty that CreateDefaultProperties adds, so reading
        ' or writing it creates the Properties collection first.
        Return CStr(Properties("Description").Value)
      End Get
      Set(ByVal value As String)
        Properties("Description").Value = value
      End Set
    End Property

    Public Overridable Property Name As String Implements IGraphicalObject.Name
      Get
        ' A Nothing or empty stored name shows as ProgrammaticName, so Name is never empty unless
        ' ProgrammaticName is.
        If String.IsNullOrEmpty(m_Name) Then
          Return ProgrammaticName
        Else
          Return m_Name
        End If
      End Get
      Set(ByVal Value As String)
        ' VB string comparison treats Nothing and "" as equal, so setting Nothing over an empty
        ' name does nothing. Otherwise Nothing is stored as "" and the text is trimmed, so " Pump
        ' " is stored as "Pump".
        If m_Name <> Value Then
          Dim oldValue As String = m_Name
          m_Name = If(Value, String.Empty).Trim()
          OnPropertyChanged(New PropertyChangedEventArgs(Me, "Name", oldValue, m_Name))
        End If
      End Set
    End Property

    <Browsable(False)> _
    Public Overridable ReadOnly Property NamePath As String
      Get
        ' Needs a document, because Document.Name is read without a Nothing check.
        Return Document.Name & NamePathSeparator & Name
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Document As IDrawingDocument
      Get
        Return m_Document
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Project As Project
      Get
        ' Unlike NamePath, a shape outside any document yields Nothing here instead of failing.
        If m_Document Is Nothing Then Return Nothing
        Return m_Document.Project
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property IsInsideProject As Boolean
      Get
        Return Project IsNot Nothing
      End Get
    End Property

    <Browsable(False)> _
    Public Overridable Property Width As Integer Implements IGraphicalObject.Width
      Get
        Return m_Bounds.Width
      End Get
      Set(ByVal Value As Integer)
        ' Keeps the current height and assigns through Size, then Bounds, so a width below 10 or
        ' above 5000 throws.
        Size = New Size(Value, Bounds.Height)
      End Set
    End Property

    <Browsable(False)> _
    Public Overridable Property Height As Integer
      Get
        Return m_Bounds.Height
      End Get
      Set(ByVal Value As Integer)
        Size = New Size(Bounds.Width, Value)
      End Set
    End Property

    <Browsable(False)> _
    Public Overridable Property Top As Integer Implements IGraphicalObject.Top
      Get
        Return m_Bounds.Top
      End Get
      Set(ByVal Value As Integer)
        ' Keeps the current Left, so only the vertical position changes.
        Location = New Point(Left, Value)
      End Set
    End Property

    <Browsable(False)> _
    Public Overridable Property Left As Integer Implements IGraphicalObject.Left
      Get
        Return m_Bounds.Left
      End Get
      Set(ByVal Value As Integer)
        ' Keeps the current Top, so only the horizontal position changes.
        Location = New Point(Value, Top)
      End Set
    End Property

    Public Shared ReadOnly Property DefaultShapeImage As Image
      Get
        ' Each read fetches the "DefaultShape" entry again through GetBlockImage.
        Return GetBlockImage("DefaultShape")
      End Get
    End Property

    <Browsable(False)> _
    Public Property Tag As Object
      Get
        Return m_Tag
      End Get
      Set(ByVal value As Object)
        m_Tag = value
      End Set
    End Property

    ''' <summary>
    ''' Unlike a control used in a form, a shape is not added to a control collection when it is added to the document.
    ''' The shape must then be able to provide an ISite from within itself.
    ''' </summary>
    Private Property site As System.ComponentModel.ISite Implements IComponent.Site
      Get
        ' A shape is not sited by a container, so it always returns its own ShapeSite; the setter
        ' discards whatever it is given.
        Return m_Site
      End Get
      Set(ByVal value As System.ComponentModel.ISite)
      End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Properties As ShapePropertyCollection
      Get
        ' The field is assigned before the creation hooks run because they call Properties.Add,
        ' which reenters this getter and must find the collection already set. Default properties
        ' come first, so CreateProperties overrides can rely on "Description" existing.
        If m_Properties Is Nothing Then
          m_Properties = New ShapePropertyCollection(Me)
          CreateDefaultProperties()
          CreateProperties()
        End If
        Return m_Properties
      End Get
    End Property

    ''' <summary>
    ''' Gets the version of the shape. The base shape version is "1".
    ''' </summary>
    ''' <remarks>
    ''' Inheritors must return a new version if customized properties are added.
    ''' In that case, the document can be serialized in new properties. The new version is returned and 
    ''' saved during serialization. After serialization, the document is inspected for each version. 
    ''' If a shape is loaded with a new version, OnShapeVersionChanged is called.
    ''' </remarks>
    <Browsable(False)> _
    Public Overridable ReadOnly Property Version As String
      Get
        ' OnAfterDeserialization compares this with the stored "VER" entry to decide whether
        ' OnShapeVersionChanged is called.
        Return "1"
      End Get
    End Property

    Protected Sub New()
      MyBase.New()
      ' A new shape starts at the origin, 100 by 100, which are the same defaults
      ' ShouldSerializeBounds and ResetBounds use.
      m_Bounds = New Rectangle(0, 0, 100, 100)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      ' Bounds, document and properties are filled in afterwards by SetObjectData, not here.
      MyBase.New(info, context)
    End Sub

    Private Sub CreateDefaultProperties()
      Properties.Add(New StringProperty("Description", String.Empty, String.Empty))
    End Sub

    Protected Overridable Sub CreateProperties()
    End Sub

    Private Sub Dispose() Implements IDisposable.Dispose
    End Sub

    Public Function GetImage() As Image
      Return GetImage(True)
    End Function

    Public Function GetImage(ByVal useCache As Boolean) As Image

      ' The uncached path returns a copy of the InternalGetImage result, so the caller owns and
      ' may dispose it; it skips the black-colour conversion.
      If Not useCache Then
        Return CType(InternalGetImage().Clone(), Image)
      End If

      Dim img As Image = Nothing

      If _ImageCache.TryGetValue(Me.GetType(), img) Then
        ' A cached image whose PixelFormat is DontCare is evicted, and the code below builds and
        ' caches a fresh one.
        If img.PixelFormat = Imaging.PixelFormat.DontCare Then
          ' The image is not to be used, remove it from the _ImageCache
          img = Nothing
          _ImageCache.Remove(Me.GetType())
        End If
      End If

      If img Is Nothing Then
        img = InternalGetImage()
        ' When Block has the customizable property "ChangeImage", the image is recoloured unless
        ' it is already converted; the Using block disposes the unconverted bitmap once the
        ' converted copy exists. The casts expect a Bitmap.
        If CustomizablePropertyManager.Exists(GetType(Blocks.Block), "ChangeImage") AndAlso Not ImageTools.IsConverted(CType(img, Bitmap)) Then
          Using bmp As Image = img
            img = ImageTools.ConvertToBlackColor(CType(bmp, Bitmap))
          End Using
        End If
        ' Only a non-Nothing image is cached. Add cannot meet an existing key, because this branch
        ' runs only when the type had no entry or its entry was just removed.
        If img IsNot Nothing Then
          _ImageCache.Add(Me.GetType(), img)
        End If
      End If

      Return img
    End Function

    Protected Overridable Function InternalGetImage() As Image
      ' Any subclass with a public property named "Image" supplies its picture through reflection;
      ' otherwise the default shape image is used.
      Dim imageProperty As PropertyInfo = Me.GetType().GetProperty("Image")
      If imageProperty IsNot Nothing Then
        Return CType(imageProperty.GetValue(Me, Nothing), Image)
      End If
      Return DefaultShapeImage
    End Function

    Protected Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
      RaiseEvent PropertyChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Called by an owned ShapeProperty. The per-property hook runs first, then a general
    ''' PropertyChanged is raised under the property's name, so listeners see "Description" like an
    ''' ordinary property.
    ''' </summary>
    Friend Sub NotifyPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
      Me.OnPropertyChanged(prop, oldValue, newValue)
      Me.OnPropertyChanged(New PropertyChangedEventArgs(Me, prop.Name, oldValue, newValue))
    End Sub

    Protected Overridable Sub OnPropertyChanged(ByVal prop As ShapeProperty, ByVal oldValue As Object, ByVal newValue As Object)
    End Sub

    Friend Overridable Sub SetDocument(ByVal newDocument As IDrawingDocument)
      Dim oldDocument As IDrawingDocument = m_Document
      ' The changing hook runs while m_Document still holds the old document.
      OnDocumentChanging(oldDocument, newDocument)

      ' When the shape moves to a different document, it is taken out of the old document's Shapes
      ' list before the field is switched.
      If (oldDocument IsNot Nothing) AndAlso (oldDocument IsNot newDocument) Then
        oldDocument.Shapes.Remove(Me)
      End If

      m_Document = newDocument

      ' During deserialization the document is assigned without the changed hook.
      If (Not Deserializing) Then
        OnDocumentChanged(oldDocument, newDocument)
      End If
    End Sub

    Protected Overridable Sub OnDocumentChanging(ByVal oldDocument As IDrawingDocument, ByVal newDocument As IDrawingDocument)
    End Sub

    Protected Overridable Sub OnDocumentChanged(ByVal oldDocument As IDrawingDocument, ByVal newDocument As IDrawingDocument)
    End Sub

    Public Sub Remove()
      Remove(Nothing)
    End Sub

    Public Overridable Sub Remove(ByVal undoCommand As CompositeCommand) Implements IRemovable.Remove
      ' A shape outside any document is left untouched. When an undo command is given, a
      ' RemoveShape entry is recorded with the current document before the removal.
      If (m_Document IsNot Nothing) Then
        If (undoCommand IsNot Nothing) Then undoCommand.Commands.Add(New RemoveShape(m_Document, Me))
        m_Document.Shapes.Remove(Me)
      End If
    End Sub

    Public MustOverride Function Clone() As Shape

    ''' <summary>
    ''' ICloneable callers get the same result as the typed Clone.
    ''' </summary>
    Private Function Clone1() As Object Implements ICloneable.Clone
      Return Clone()
    End Function

    Public Overridable Sub CopyShapeProperties(ByVal toShape As Shape)
      ' Goes through the target's Bounds setter, so the target raises its change event.
      toShape.Bounds = Bounds
      ' Reads Name, not m_Name, so a source without its own name gives the target its
      ' ProgrammaticName as an explicit name.
      toShape.Name = Name

      Dim toProp As ShapeProperty

      ' Properties are copied only if the source collection was ever created. Matching uses the
      ' case-insensitive name lookup, and properties the target lacks are skipped; reading
      ' toShape.Properties creates the target's collection if needed.
      If m_Properties IsNot Nothing Then
        For Each prop As ShapeProperty In m_Properties
          toProp = toShape.Properties.GetProperty(prop.Name)
          If toProp IsNot Nothing Then
            prop.CopyTo(toProp)
          End If
        Next
      End If
    End Sub

    Protected Function ShouldSerializeName() As Boolean
      ' Used by designers through the ShouldSerialize convention; a name equal to ProgrammaticName
      ' counts as default.
      Return (Name <> ProgrammaticName)
    End Function

    Protected Sub ResetName()
      ' Stores ProgrammaticName as an explicit name, not an empty one, and raises the Name event
      ' if it changed.
      Name = ProgrammaticName
    End Sub

    Protected Function ShouldSerializeBounds() As Boolean
      ' True when any of Left, Top, Width or Height differs from the 0, 0, 100, 100 default.
      Return m_Bounds.Left <> 0 _
          Or m_Bounds.Top <> 0 _
          Or m_Bounds.Width <> 100 _
          Or m_Bounds.Height <> 100
    End Function

    Protected Sub ResetBounds()
      ' Writes the field directly, so no width check and no PropertyChanged.
      m_Bounds = New Rectangle(0, 0, 100, 100)
    End Sub

    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.GetObjectData(info, context)
      info.AddValue("VER", Version)
      info.AddValue("Doc", m_Document, GetType(IDrawingDocument))
      ' Bounds are stored as "Left,Top,Right,Bottom"; a rectangle at 10,20 with size 100 by 50 is
      ' written as "10,20,110,70".
      info.AddValue("Bds", String.Format("{0},{1},{2},{3}", m_Bounds.Left, m_Bounds.Top, m_Bounds.Right, m_Bounds.Bottom))
      ' "Props" is always written: a bag when at least one property can be serialized, otherwise
      ' Nothing typed as ShapePropertyBag.
      If m_Properties IsNot Nothing AndAlso m_Properties.HasPropertiesToSerialize Then
        Dim bag As New ShapePropertyBag(m_Properties)
        info.AddValue("Props", bag)
      Else
        info.AddValue("Props", Nothing, GetType(ShapePropertyBag))
      End If
    End Sub

    Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
      MyBase.SetObjectData(info)
      m_Document = CType(info.GetValue("Doc", GetType(IDrawingDocument)), IDrawingDocument)

      ' Data without "Props", or a bag that fails to cast or deserialize, leaves every property at
      ' its created default. Applying a bag reads Properties, so the collection is built here.
      If SerializationTools.SerializationInfoContainsElementName(info, "Props") Then
        Try
          Dim bag As ShapePropertyBag = CType(info.GetValue("Props", GetType(ShapePropertyBag)), ShapePropertyBag)
          If bag IsNot Nothing AndAlso bag.HasSerializedProperties Then
            bag.SetSerializedValues(Properties)
          End If
        Catch ex As InvalidCastException
          'Nothing to do.
        Catch ex As SerializationException
          'Nothing to do.
        End Try
      End If
      Try
        ' Parses the "Left,Top,Right,Bottom" text back with FromLTRB, so "10,20,110,70" gives
        ' location 10,20 and size 100 by 50. If the text cannot be read or parsed, "Bds" is read
        ' as a Rectangle object instead; neither path runs the width check.
        Dim boundsParts As String() = info.GetString("Bds").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        m_Bounds = Rectangle.FromLTRB(CInt(boundsParts(0)), CInt(boundsParts(1)), CInt(boundsParts(2)), CInt(boundsParts(3)))
      Catch ex1 As Exception
        'this is for backward compatibility
        m_Bounds = CType(info.GetValue("Bds", GetType(Rectangle)), Rectangle)
      End Try
    End Sub

    Protected Overrides Sub OnAfterDeserialization(ByVal info As SerializationInfo)
      MyBase.OnAfterDeserialization(info)
      ' A shape saved under another Version string gets OnShapeVersionChanged with the saved one.
      ' Any exception, including one thrown by that hook, is swallowed.
      If SerializationTools.SerializationInfoContainsElementName(info, "VER") Then
        Try
          Dim oldVersion As String = info.GetString("VER")
          If oldVersion <> Version Then OnShapeVersionChanged(oldVersion)
        Catch ex As Exception
          'Do nothing
        End Try
      End If
    End Sub

    Private Function GetAttributes() As System.ComponentModel.AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
      ' Each of these members passes noCustomTypeDesc = True, so TypeDescriptor uses reflection
      ' instead of calling back into this implementation.
      Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Private Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
      Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Private Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
      Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Private Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
      Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Private Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
      Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Private Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
      Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Private Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
      Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Private Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
      Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Private Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
      Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Private Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
      ' Both GetProperties overloads use the same helper; this one passes an empty attribute
      ' filter.
      Return ObjectTypeDescriptorHelper.GetProperties(Me, New Attribute() {})
    End Function

    Private Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
      Return ObjectTypeDescriptorHelper.GetProperties(Me, attributes)
    End Function

    Private Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
      ' Every descriptor edits the shape itself, so property-grid changes land on this object.
      Return Me
    End Function

    Friend Sub NotifyDevicePlatformChanged(ByVal e As EventArgs)
      ' Needs the shape to be in a project, because Project is used without a Nothing check. The
      ' hook runs only when the project has a platform that supports this shape.
      If (Me.Project.DevicePlatform IsNot Nothing AndAlso Me.Project.DevicePlatform.IsShapeSupported(Me)) Then
        OnDevicePlatformChanged(e)
      End If
    End Sub

    Protected Overridable Sub OnDevicePlatformChanged(ByVal e As EventArgs)
    End Sub

    Protected Overridable Sub OnShapeVersionChanged(ByVal oldVersion As String)
    End Sub

    Public Shared Function GetBlockImage(ByVal name As String) As Bitmap
      ' Entries are fetched by name through ResourceObjectStore under the "BlockImages" category
      ' and cast to Bitmap.
      Return CType(ResourceObjectStore.GetResourceObject(name, "BlockImages", My.Resources.BlockImages.ResourceManager), Bitmap)
    End Function

    Public Shared Function GetBlockImageWithResourceColorScheme(ByVal name As String) As Image
      Dim img As Image = CType(ResourceObjectStore.GetResourceObject(name, "BlockImages", My.Resources.BlockImages.ResourceManager), Image)
      ' A missing resource yields Nothing; otherwise the image is converted to the resource colour
      ' scheme.
      If img Is Nothing Then Return Nothing
      Return ResourceUsageInfo.ConvertImageToResourceColorScheme(img)
    End Function

  End Class

  <Serializable()> _
  Public Class ShapeCollection
    Inherits PowerList(Of Shape)

    ''' <summary>
    ''' The data the memory-element ports of a composite's SmartVue readers and writers carry: a condition is Boolean,
    ''' a register a Value, the register's update flag Digital. Each member is the code of the memory element that
    ''' carries such data (the same on BACnet and IP controllers), so the generic SmartVue blocks pass it as their
    ''' memory element.
    ''' </summary>
    Public Enum PortDataTypes
      [Boolean] = Compilation.Bacnet.BacnetMemoryElement.SmartVueCondition
      Value = Compilation.Bacnet.BacnetMemoryElement.SmartVueRegister
      Digital = Compilation.Bacnet.BacnetMemoryElement.SmartVueRegisterUpdate
    End Enum

    Public Sub New()
      MyBase.New()
    End Sub

    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Public Function GetAllBlocks() As BlockCollection
      ' Builds a new collection holding only the Block instances, in list order; the list itself
      ' is unchanged.
      Dim blocks As New BlockCollection()
      For Each shp As Shape In Me
        If TypeOf shp Is Block Then
          blocks.Add(CType(shp, Block))
        End If
      Next
      Return blocks
    End Function

    Public Sub SortByHorizontalLocation(ByVal ascending As Boolean)
      ' The two sort methods differ only in the first comparer argument; the second passes the
      ' requested direction.
      Sort(New GraphicalObjectLocationComparer(True, ascending))
    End Sub

    Public Sub SortByVerticalLocation(ByVal ascending As Boolean)
      Sort(New GraphicalObjectLocationComparer(False, ascending))
    End Sub

  End Class

End Namespace
