' Models BLE services and the typed elements of a characteristic value as property-bearing
' components, and turns trees of those elements into bytes. Each element makes its bytes in
' GetBinaryData, and containers join their children's bytes in collection order, so the byte
' layout follows a depth-first walk of the tree. List and Array put a size field before their
' joined children. BLEBinaryCollectionSizeRepresentationHelper builds that field and enforces its
' limits. List and Array also check every replacement collection and every single insert, and move
' their insert handler whenever the Elements collection is swapped.
Imports System.IO
Imports System.Xml.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Tools

Namespace Configuration.Common.BLE

#Region "Service"

  ''' <summary>
  ''' Describes a BLE Service element that can contain multiple Characteristics.
  ''' </summary>
  <XmlElementName("Service")>
  <ObjectXmlWriter(GetType(BLEServiceXmlWriter))>
  Public Class BLEService
    Inherits Component

    ''' <summary>
    ''' Name is overridden only to attach the attribute marker; the value still comes from the base
    ''' Component.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    <ReadOnlyProperty(True)>
    Public ReadOnly Property Id() As GenericProperty(Of UInteger)
      Get
        ' The Id property is created in InitializeProperties, so this lookup depends on that call
        ' having registered "Id" under exactly this key.
        Return properties("Id")
      End Get
    End Property

    ''' <summary>
    ''' The empty element name is passed through to the XML writer as given; the collection itself
    ''' starts as a fresh empty BLECharacteristicCollection.
    ''' </summary>
    <XmlElementName("")>
    Public ReadOnly Property Characteristics() As GenericProperty(Of BLECharacteristicCollection)
      Get
        Return properties("Characteristics")
      End Get
    End Property

    Public Sub New()
      MyBase.New(String.Empty)
    End Sub

    ''' <summary>
    ''' The Id is stored with FastSetValue after the base constructor has run, because the "Id"
    ''' property only exists once InitializeProperties has added it.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal id As UInteger)
      MyBase.New(name)

      Me.Id.FastSetValue(id)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' The base properties are registered first, then Id and Characteristics, and Save is called
    ''' only after all of them are in place.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      AddProperty(New GenericProperty(Of UInteger)(Me, "Id"))
      AddProperty(New GenericProperty(Of BLECharacteristicCollection)(Me, "Characteristics", New BLECharacteristicCollection()))

      Save()
    End Sub

  End Class

#End Region

#Region "Values"

#Region "BLEValue"

  ''' <summary>
  ''' Represents a BLE value
  ''' </summary>
  <ObjectXmlWriter(GetType(BLEValueXmlWriter))>
  Public MustInherit Class BLEValue(Of T)
    Inherits Component
    Implements IBLEValue

    ''' <summary>
    ''' Values hide their Name from the property grid and from XML output, so only the data is shown
    ''' and written.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    <XmlVisible(False)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    ''' <summary>
    ''' Reports the closed generic argument, for example Short for a BLEValue(Of Short), so callers
    ''' can inspect the type without knowing T.
    ''' </summary>
    Public ReadOnly Property DataType As Type
      Get
        Return GetType(T)
      End Get
    End Property

    <XmlElementName("")>
    Public ReadOnly Property Data As GenericProperty(Of T)
      Get
        Return properties("Data")
      End Get
    End Property

    ''' <summary>
    ''' The BLE value data
    ''' </summary>
    Private Property IBLEValue_Data As Object Implements IBLEValue.Data
      Get
        ' Untyped view of Data used through IBLEValue; assigning an object that cannot be
        ' converted to T fails at run time in the setter.
        Return Data.Value
      End Get
      Set(value As Object)
        Data.Value = value
      End Set
    End Property

    Public Sub New()
      MyBase.New(String.Empty)
    End Sub

    ''' <summary>
    ''' The default attribute must be attached before ResetToDefault, since the reset reads the
    ''' default from that attribute; Save then records the reset value on the Data property.
    ''' </summary>
    Public Sub New(ByVal defaultValue As T)
      MyBase.New(String.Empty)

      Data.AddAttribute(New System.ComponentModel.DefaultValueAttribute(defaultValue))
      Data.ResetToDefault()
      Data.Save()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      AddProperty(New GenericProperty(Of T)(Me, "Data"))

      Save()
    End Sub

    Public Overrides Function ToString() As String
      ' A null payload gives Nothing rather than an empty string, so callers must handle Nothing.
      Return If(Data.Value Is Nothing, Nothing, Data.Value.ToString())
    End Function

  End Class

#End Region

  ''' <summary>
  ''' Shared helper for the size field written before List and Array contents; the private
  ''' constructor prevents instances.
  ''' </summary>
  Public NotInheritable Class BLEBinaryCollectionSizeRepresentationHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gets the number of bytes used to represent the size of a BLE collection.
    ''' </summary>
    ''' <param name="representation">Targeted BLE collection size representation</param>
    ''' <returns>The number of bytes used to represent the size of a BLE collection</returns>
    Public Shared Function GetBinarySize(ByVal representation As BLEBinaryCollectionSizeRepresentation) As Integer
      ' Maps each prefix kind to its width in bytes; any enum value outside the three known kinds
      ' throws instead of returning a width.
      Select Case representation
        Case BLEBinaryCollectionSizeRepresentation.None : Return 0
        Case BLEBinaryCollectionSizeRepresentation.Small : Return 1
        Case BLEBinaryCollectionSizeRepresentation.Large : Return 2
        Case Else : Throw New ArgumentException(String.Format("Unknown representation of: {0}", representation.ToString), "representation")
      End Select
    End Function

    ''' <summary>
    ''' Upper bound, in bytes, on a collection's serialized elements for each prefix size: None
    ''' allows 512, Small 255 and Large 510. Prefix and elements together stay within 512 bytes for
    ''' None and Large.
    ''' </summary>
    Public Shared Function GetElementsMaxBinarySize(ByVal representation As BLEBinaryCollectionSizeRepresentation) As Integer
      ' For Large, a 2-byte prefix plus at most 510 element bytes gives a maximum of 512 bytes in
      ' total.
      Select Case representation
        Case BLEBinaryCollectionSizeRepresentation.None : Return 512
        Case BLEBinaryCollectionSizeRepresentation.Small : Return 255
        Case BLEBinaryCollectionSizeRepresentation.Large : Return 510
        Case Else : Throw New ArgumentException(String.Format("Unknown representation of: {0}", representation.ToString), "representation")
      End Select
    End Function

    ''' <summary>
    ''' Writes only the size prefix and returns how many prefix bytes it wrote; the caller writes
    ''' the element bytes afterwards. For example, 40 element bytes with Large write a 2-byte field
    ''' holding 40 and return 2.
    ''' </summary>
    Public Shared Function WriteToBinaryStream(ByVal stream As Stream, ByVal elementsSize As Integer, ByVal endianness As Endianness, ByVal representation As BLEBinaryCollectionSizeRepresentation) As Integer
      Dim maxElementsSize As Integer = GetElementsMaxBinarySize(representation)

      ' The limit is checked before anything is written, so an oversized collection leaves the
      ' stream untouched. For example, 300 bytes of elements with Small (limit 255) throws here.
      If elementsSize > maxElementsSize Then
        Throw New ArgumentException(String.Format("Collection elements size of {0} exceeds the {1} bytes limit.", elementsSize, maxElementsSize))
      End If

      'Size is always represented as an UnsignedInteger using the specified byte size and endianness
      Dim sizeData As Byte() = BinaryConverter.GetBytes(CULng(elementsSize), GetBinarySize(representation), endianness)

      ' With None the field width is 0, so nothing that carries the size reaches the stream and
      ' readers must know the length another way.
      stream.Write(sizeData, 0, sizeData.Length)

      Return sizeData.Length
    End Function

  End Class

#Region "VarList"

  ''' <summary>
  ''' A List may hold only BLEGroupElement items. The check runs both when a whole collection is
  ''' assigned and on each single insert.
  ''' </summary>
  <XmlElementName("List")>
  <ObjectXmlWriter(GetType(BLEListElementXmlWriter))>
  Public Class BLEListElement
    Inherits BLEElement
    Implements IBLEElementContainer
    Implements IBLEBinaryRepresentableCollection

    ''' <summary>
    ''' The prefix kind defaults to Large and is held in a plain field, not registered through
    ''' AddProperty like the other properties.
    ''' </summary>
    Private m_ElementsSizeBinaryRepresentation As BLEBinaryCollectionSizeRepresentation = BLEBinaryCollectionSizeRepresentation.Large

    Private ReadOnly Property IBLEElementContainer_Elements As BLEElementCollection Implements IBLEElementContainer.Elements
      Get
        ' Through the interface a missing collection reads as a new empty one, so callers never
        ' get Nothing; items added to that temporary collection are not kept.
        Return If(Me.Elements.Value Is Nothing, New BLEElementCollection(), Me.Elements.Value)
      End Get
    End Property

    <XmlElementName("")>
    Public ReadOnly Property Elements As GenericProperty(Of BLEElementCollection)
      Get
        Return properties("Elements")
      End Get
    End Property

    Public Property ElementsBinarySizeRepresentation As BLEBinaryCollectionSizeRepresentation Implements IBLEBinaryRepresentableCollection.ElementsBinarySizeRepresentation
      Get
        Return Me.m_ElementsSizeBinaryRepresentation
      End Get
      Set(ByVal value As BLEBinaryCollectionSizeRepresentation)
        Me.m_ElementsSizeBinaryRepresentation = value
      End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' A new empty collection is created for each instance, and its insert handler is attached
      ' right away, so inserts into the first collection are checked even though no change event
      ' has fired.
      AddProperty(New GenericProperty(Of BLEElementCollection)(Me, "Elements", New BLEElementCollection()))

      RegisterElementsCollectionHandlers(Elements.Value)

      Save()
    End Sub

    Protected Overrides Sub OnPropertyValueChanging(ByVal e As PropertyValueChangingEventArgs)
      ' Only a value change on Elements itself is checked; changes reported by other properties,
      ' or other events of Elements, pass straight to the base.
      If e.RootEvent.Property Is Me.Elements AndAlso e.RootEvent.ValueChanging Then
        ' Validation runs before the base handler sees the event, so an invalid replacement
        ' collection throws before any base processing.
        OnElementsCollectionChanging(e)
      End If

      MyBase.OnPropertyValueChanging(e)
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
      ' The handler moves only after the change has happened, so it is never attached to a
      ' collection that failed validation.
      If e.RootEvent.Property Is Me.Elements AndAlso e.RootEvent.ValueChanged Then
        OnElementsCollectionChanged(e)
      End If

      MyBase.OnPropertyChanged(e)
    End Sub

    Private Sub RegisterElementsCollectionHandlers(ByVal collection As BLEElementCollection)
      AddHandler collection.Inserting, AddressOf OnElementInserting
    End Sub

    Private Sub UnregisterElementsCollectionHandlers(ByVal collection As BLEElementCollection)
      RemoveHandler collection.Inserting, AddressOf OnElementInserting
    End Sub

    ''' <summary>
    ''' A null replacement is accepted without checks; OnElementsCollectionChanged then simply
    ''' attaches no handler.
    ''' </summary>
    Private Sub OnElementsCollectionChanging(ByVal e As PropertyValueChangingEventArgs)
      If e.NewValue IsNot Nothing Then
        ValidateCollectionElementsCompatibility(DirectCast(e.NewValue, BLEElementCollection))
      End If
    End Sub

    ''' <summary>
    ''' Every item must be a BLEGroupElement or a subclass of it, since TypeOf also matches
    ''' subclasses. An empty collection passes.
    ''' </summary>
    Private Sub ValidateCollectionElementsCompatibility(ByVal collection As BLEElementCollection)
      With collection.GetEnumerator()
        While .MoveNext()
          If TypeOf .Current IsNot BLEGroupElement Then
            Throw New InvalidOperationException(String.Format("{0} list can only contains elements of type {1}", Me.Name.Value, GetType(BLEGroupElement).Name))
          End If
        End While
      End With
    End Sub

    ''' <summary>
    ''' The handler is removed from the old collection so that later inserts into the detached
    ''' collection are no longer checked by this list and no longer refer to it.
    ''' </summary>
    Private Sub OnElementsCollectionChanged(ByVal e As PropertyValueChangedEventArgs)
      'Untrack changes on old collection
      If e.RootEvent.OldValue IsNot Nothing Then
        UnregisterElementsCollectionHandlers(DirectCast(e.RootEvent.OldValue, BLEElementCollection))
      End If

      'Track changes on new collection
      If e.RootEvent.NewValue IsNot Nothing Then
        RegisterElementsCollectionHandlers(DirectCast(e.RootEvent.NewValue, BLEElementCollection))
      End If
    End Sub

    ''' <summary>
    ''' Runs for each insert into the watched collection and rejects it by throwing, so the
    ''' exception reaches whoever called the insert.
    ''' </summary>
    Private Sub OnElementInserting(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of BLEElement))
      'Allow only BLEGroupElement list elements
      If TypeOf e.Element IsNot BLEGroupElement Then
        Throw New InvalidOperationException(String.Format("{0} list can only contains elements of type {1}", Me.Name.Value, GetType(BLEGroupElement).Name))
      End If
    End Sub

    ''' <summary>
    ''' The element bytes are built first because their length is what goes into the prefix. For
    ''' example, two groups of 3 bytes with Large give 2 + 6 = 8 bytes; more than 510 element bytes
    ''' throws.
    ''' </summary>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      Dim elementsData As Byte() = GetElementsBinaryData(endianness)
      Dim binaryData As Byte()

      Using stream As New MemoryStream()
        BLEBinaryCollectionSizeRepresentationHelper.WriteToBinaryStream(stream, elementsData.Length, endianness, Me.ElementsBinarySizeRepresentation)

        stream.Write(elementsData, 0, elementsData.Length)
        ' Shrinking Capacity to Length makes the stream reallocate to the exact size, so GetBuffer
        ' returns an array with no spare trailing bytes.
        stream.Capacity = CInt(stream.Length)
        binaryData = stream.GetBuffer()
      End Using

      Return binaryData
    End Function

    ''' <summary>
    ''' Joins each element's bytes in collection order with no separators; groups add no length of
    ''' their own, so the contents are the group bodies back to back. A null collection gives an
    ''' empty array.
    ''' </summary>
    Public Function GetElementsBinaryData(ByVal endianness As Endianness) As Byte() Implements IBLEBinaryRepresentableCollection.GetElementsBinaryData
      Dim binaryData As Byte() = New Byte() {}

      If Me.Elements.Value IsNot Nothing Then
        Using stream As New MemoryStream()
          For Each element As BLEElement In Me.Elements.Value
            element.WriteToBinaryStream(stream, endianness)
          Next

          'Set correct length for the buffer
          stream.Capacity = CInt(stream.Length)
          binaryData = stream.GetBuffer()
        End Using
      End If

      Return binaryData
    End Function

  End Class

#End Region

#Region "VarArray"

  ''' <summary>
  ''' An Array holds items of one exact runtime type and one Id; the first item fixes both for the
  ''' rest.
  ''' </summary>
  <XmlElementName("Array")>
  Public Class BLEArrayElement
    Inherits BLEElement
    Implements IBLEElementContainer
    Implements IBLEBinaryRepresentableCollection

    ''' <summary>
    ''' Defaults to Large, so a 2-byte size field comes before the elements unless changed.
    ''' </summary>
    Private m_ElementsSizeBinaryRepresentation As BLEBinaryCollectionSizeRepresentation = BLEBinaryCollectionSizeRepresentation.Large

    Private ReadOnly Property IBLEElementContainer_Elements As BLEElementCollection Implements IBLEElementContainer.Elements
      Get
        Return If(Me.Elements.Value Is Nothing, New BLEElementCollection(), Me.Elements.Value)
      End Get
    End Property

    <XmlElementName("")>
    Public ReadOnly Property Elements As GenericProperty(Of BLEElementCollection)
      Get
        Return properties("Elements")
      End Get
    End Property

    Public Property ElementsBinarySizeRepresentation As BLEBinaryCollectionSizeRepresentation Implements IBLEBinaryRepresentableCollection.ElementsBinarySizeRepresentation
      Get
        Return Me.m_ElementsSizeBinaryRepresentation
      End Get
      Set(ByVal value As BLEBinaryCollectionSizeRepresentation)
        Me.m_ElementsSizeBinaryRepresentation = value
      End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' Each instance gets its own empty collection, and the insert check is attached immediately
      ' so the first insert is covered.
      AddProperty(New GenericProperty(Of BLEElementCollection)(Me, "Elements", New BLEElementCollection()))

      RegisterElementsCollectionHandlers(Elements.Value)

      Save()
    End Sub

    Protected Overrides Sub OnPropertyValueChanging(ByVal e As PropertyValueChangingEventArgs)
      ' Only replacement of the Elements value is checked here; the base class still gets every
      ' event afterwards.
      If e.RootEvent.Property Is Me.Elements AndAlso e.RootEvent.ValueChanging Then
        OnElementsCollectionChanging(e)
      End If

      MyBase.OnPropertyValueChanging(e)
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
      If e.RootEvent.Property Is Me.Elements AndAlso e.RootEvent.ValueChanged Then
        OnElementsCollectionChanged(e)
      End If

      MyBase.OnPropertyChanged(e)
    End Sub

    Private Sub RegisterElementsCollectionHandlers(ByVal collection As BLEElementCollection)
      AddHandler collection.Inserting, AddressOf OnElementInserting
    End Sub

    Private Sub UnregisterElementsCollectionHandlers(ByVal collection As BLEElementCollection)
      RemoveHandler collection.Inserting, AddressOf OnElementInserting
    End Sub

    Private Sub OnElementsCollectionChanging(ByVal e As PropertyValueChangingEventArgs)
      If e.NewValue IsNot Nothing Then
        ValidateCollectionElementsCompatibility(DirectCast(e.NewValue, BLEElementCollection))
      End If
    End Sub

    ''' <summary>
    ''' The first item sets the expected type and Id, and each later item must match both. Two Int8
    ''' elements with Id 3 pass, while a following Int16 or an Int8 with Id 4 throws. GetType is
    ''' compared exactly, so subclasses do not match.
    ''' </summary>
    Private Sub ValidateCollectionElementsCompatibility(ByVal collection As BLEElementCollection)
      Dim elementsType As Type = Nothing
      Dim elementsId As Integer

      With collection.GetEnumerator()
        While .MoveNext()
          Dim element As BLEElement = .Current

          If elementsType Is Nothing Then
            elementsType = element.GetType()
            elementsId = element.Id.Value
          Else
            If element.GetType IsNot elementsType OrElse element.Id.Value <> elementsId Then
              Throw New InvalidOperationException(String.Format("{0} array can only contains elements of type {1} and id {2}", Me.Name.Value, elementsType.Name, elementsId))
            End If
          End If
        End While
      End With
    End Sub

    ''' <summary>
    ''' The insert check follows the current collection: it is removed from the old one and added to
    ''' the new one, and a null value on either side is skipped.
    ''' </summary>
    Private Sub OnElementsCollectionChanged(ByVal e As PropertyValueChangedEventArgs)
      'Untrack changes on old collection
      If e.RootEvent.OldValue IsNot Nothing Then
        UnregisterElementsCollectionHandlers(DirectCast(e.RootEvent.OldValue, BLEElementCollection))
      End If

      'Track changes on new collection
      If e.RootEvent.NewValue IsNot Nothing Then
        RegisterElementsCollectionHandlers(DirectCast(e.RootEvent.NewValue, BLEElementCollection))
      End If
    End Sub

    Private Sub OnElementInserting(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of BLEElement))
      ' The Integer count is used as a Boolean, so any non-zero count takes this branch. An empty
      ' array accepts any first element, which then sets the rule.
      If Me.Elements.Value.Count Then
        ' The first stored item is the reference. Both its exact runtime type and its Id must
        ' match the incoming element.
        Dim elementsType As Type = Me.Elements.Value(0).GetType()
        Dim elementsId As Integer = Me.Elements.Value(0).Id.Value

        If e.Element.GetType IsNot elementsType OrElse e.Element.Id.Value <> elementsId Then
          Throw New InvalidOperationException(String.Format("{0} array can only contains elements of type {1} and id {2}", Me.Name.Value, elementsType.Name, elementsId))
        End If
      End If
    End Sub

    ''' <summary>
    ''' The layout is a size prefix followed by the joined element bytes, with the same limits as
    ''' List, for example at most 255 element bytes when the prefix is Small.
    ''' </summary>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      Dim elementsData As Byte() = GetElementsBinaryData(endianness)
      Dim binaryData As Byte()

      Using stream As New MemoryStream()
        BLEBinaryCollectionSizeRepresentationHelper.WriteToBinaryStream(stream, elementsData.Length, endianness, Me.ElementsBinarySizeRepresentation)

        stream.Write(elementsData, 0, elementsData.Length)
        ' Sizing the capacity to the written length makes GetBuffer return an exact-length array.
        stream.Capacity = CInt(stream.Length)
        binaryData = stream.GetBuffer()
      End Using

      Return binaryData
    End Function

    ''' <summary>
    ''' A null collection gives an empty array, so GetBinaryData then writes a prefix holding 0.
    ''' </summary>
    Public Function GetElementsBinaryData(ByVal endianness As Endianness) As Byte() Implements IBLEBinaryRepresentableCollection.GetElementsBinaryData
      Dim binaryData As Byte() = New Byte() {}

      If Me.Elements.Value IsNot Nothing Then
        Using stream As New MemoryStream()
          For Each element As BLEElement In Me.Elements.Value
            element.WriteToBinaryStream(stream, endianness)
          Next

          'Set correct length for the buffer
          stream.Capacity = CInt(stream.Length)
          binaryData = stream.GetBuffer()
        End Using
      End If

      Return binaryData
    End Function

  End Class

#End Region

#Region "Boolean"

  <XmlElementName("Boolean")>
  <ObjectXmlWriter(GetType(BLEBooleanValueElementXmlWriter))>
  Public Class BLEBooleanValueElement
    Inherits BLEValueElement(Of Boolean)

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer, ByVal defaultValue As Boolean)
      MyBase.New(name, id, defaultValue)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Get binary data
    ''' </summary>
    ''' <param name="endianness">Endianness to be used when creating or binding using binary data</param>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      ' True becomes the single byte 1. For false, New Byte(0) {} declares an upper bound of 0,
      ' which makes a one-element array holding 0, so both cases give exactly one byte.
      Return If(Value.Value, New Byte() {1}, New Byte(0) {})
    End Function

  End Class

#End Region

#Region "ElementCollection"

  ''' <summary>
  ''' List and Array subscribe to this collection's Inserting event to check each item as it is
  ''' added.
  ''' </summary>
  Public Class BLEElementCollection
    Inherits ObjectPropertyContainerCollection(Of BLEElement)

    Public Sub New()
      MyBase.New()
    End Sub

  End Class

#End Region

#Region "BLEElement"

  ''' <summary>
  ''' Element of a BLE Characteristic
  ''' </summary>
  <ObjectXmlWriter(GetType(BLEElementXmlWriter))>
  Public MustInherit Class BLEElement
    Inherits Component
    Implements IBLEBinaryRepresentable

    ''' <summary>
    ''' Get binary data
    ''' </summary>
    ''' <param name="endianness">Endianness to be used when creating or binding using binary data</param>
    Public MustOverride Function GetBinaryData(ByVal endianness As Endianness) As Byte() Implements IBLEBinaryRepresentable.GetBinaryData

    ''' <summary>
    ''' Unlike BLEValue, elements show their Name and write it as an XML attribute.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    <ReadOnlyProperty(True)>
    Public ReadOnly Property Id() As GenericProperty(Of Integer)
      Get
        Return Me.properties("Id")
      End Get
    End Property

    Public Sub New()
      MyBase.New(String.Empty)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name)

      ' The Id is set after the base constructor, because it can only be set once
      ' InitializeProperties has created the "Id" property.
      Me.Id.FastSetValue(id)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      Me.AddProperty(New GenericProperty(Of Integer)(Me, "Id"))

      Me.Save()
    End Sub

    ''' <summary>
    ''' The size is found by building the full byte array in little-endian order and counting it.
    ''' Endianness changes only byte order in the shown subclasses, so the count is the same either
    ''' way, but each call serializes the whole subtree.
    ''' </summary>
    Public Function GetBinarySize() As Integer Implements IBLEBinaryRepresentable.GetBinarySize
      Return Me.GetBinaryData(Endianness.LittleEndian).Length
    End Function

    ''' <summary>
    ''' Returns the number of bytes written so containers can add up sizes as they go; the stream
    ''' position moves forward by that amount.
    ''' </summary>
    Public Function WriteToBinaryStream(ByVal stream As Stream, ByVal endianness As Endianness) As Integer Implements IBLEBinaryRepresentable.WriteToBinaryStream
      Dim binaryData As Byte() = Me.GetBinaryData(endianness)

      stream.Write(binaryData, 0, binaryData.Length)

      Return binaryData.Length
    End Function

  End Class

#End Region

#Region "Group"

  ''' <summary>
  ''' A Group is an unprefixed sequence of child elements. No insert handler is attached, so any
  ''' BLEElement type may be added.
  ''' </summary>
  <XmlElementName("Group")>
  <ObjectXmlWriter(GetType(BLEGroupElementXmlWriter))>
  Public Class BLEGroupElement
    Inherits BLEElement
    Implements IBLEElementContainer

    Private ReadOnly Property IBLEElementContainer_Elements As BLEElementCollection Implements IBLEElementContainer.Elements
      Get
        Return If(Me.Elements.Value Is Nothing, New BLEElementCollection(), Me.Elements.Value)
      End Get
    End Property

    <XmlElementName("")>
    Public ReadOnly Property Elements As GenericProperty(Of BLEElementCollection)
      Get
        Return properties("Elements")
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      AddProperty(New GenericProperty(Of BLEElementCollection)(Me, "Elements", New BLEElementCollection()))

      Save()
    End Sub

    ''' <summary>
    ''' The children's bytes are joined in order with no count or size field. For example, a Boolean
    ''' followed by an Int16 gives 1 + 2 = 3 bytes. A null collection gives an empty array.
    ''' </summary>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      Dim binaryData As Byte() = New Byte() {}

      If Me.Elements.Value IsNot Nothing Then
        Using stream As New MemoryStream()
          For Each element As BLEElement In Me.Elements.Value
            element.WriteToBinaryStream(stream, endianness)
          Next

          'Set correct length for the buffer
          stream.Capacity = CInt(stream.Length)
          binaryData = stream.GetBuffer()
        End Using
      End If

      Return binaryData
    End Function

  End Class

#End Region

#Region "Int16"

  <XmlElementName("Int16")>
  <ObjectXmlWriter(GetType(BLESignedInt16ValueElementXmlWriter))>
  Public Class BLESignedInt16ValueElement
    Inherits BLEValueElement(Of Short)

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer, ByVal defaultValue As Short)
      MyBase.New(name, id, defaultValue)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Get binary data
    ''' </summary>
    ''' <param name="endianness">Endianness to be used when creating or binding using binary data</param>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      ' The Short value is converted to bytes in the requested byte order.
      Return BinaryConverter.GetBytes(Value.Value, endianness)
    End Function

  End Class

#End Region

#Region "Int32"

  <XmlElementName("Int32")>
  <ObjectXmlWriter(GetType(BLESignedInt32ValueElementXmlWriter))>
  Public Class BLESignedInt32ValueElement
    Inherits BLEValueElement(Of Integer)

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer, ByVal defaultValue As Integer)
      MyBase.New(name, id, defaultValue)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Get binary data
    ''' </summary>
    ''' <param name="endianness">Endianness to be used when creating or binding using binary data</param>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      ' The Integer value is converted to bytes in the requested byte order.
      Return BinaryConverter.GetBytes(Value.Value, endianness)
    End Function

  End Class

#End Region

#Region "UVarInt"

  <XmlElementName("UVarInt")>
  <ObjectXmlWriter(GetType(BLEUnsignedVariableIntValueElementXmlWriter))>
  Public Class BLEUnsignedVariableIntValueElement
    Inherits BLEValueElement(Of ULong)

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer, ByVal defaultValue As ULong)
      MyBase.New(name, id, defaultValue)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Get binary data
    ''' </summary>
    ''' <param name="endianness">Endianness to be used when creating or binding using binary data</param>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      'Value
      Dim valueBinaryData As Byte() = Me.GetVariableBinaryData(endianness)
      Dim binaryData As Byte()

      Using stream As New MemoryStream()
        'Size
        stream.WriteByte(CByte(valueBinaryData.Length))

        stream.Write(valueBinaryData, 0, valueBinaryData.Length)
        stream.Capacity = CInt(stream.Length)
        binaryData = stream.GetBuffer()
      End Using

      Return binaryData
    End Function

    Public Function GetVariableBinaryData(ByVal endianness As Endianness) As Byte()
      ' Picks the smallest width from 1, 2, 4 or 8 that holds the value. Comparing v with True is
      ' the same as testing the range directly, and for a ULong the ">= 0" part is always true.
      ' For example, 255 takes 1 byte, 70000 takes 4, and 4294967296 takes 8.
      Dim binaryData As Byte() = New Byte() {}
      Dim v As Boolean = True

      If v = (Value.Value >= 0 AndAlso Value.Value <= 255) Then
        binaryData = BinaryConverter.GetBytes(Value.Value, 1, endianness)
      ElseIf v = (Value.Value >= 0 AndAlso Value.Value <= 65535) Then
        binaryData = BinaryConverter.GetBytes(Value.Value, 2, endianness)
      ElseIf v = (Value.Value >= 0 AndAlso Value.Value <= 4294967295UL) Then
        binaryData = BinaryConverter.GetBytes(Value.Value, 4, endianness)
      Else
        binaryData = BinaryConverter.GetBytes(Value.Value, 8, endianness)
      End If

      Return binaryData
    End Function

  End Class

#End Region

#Region "VarInt"

  <XmlElementName("VarInt")>
  <ObjectXmlWriter(GetType(BLESignedVariableIntValueElementXmlWriter))>
  Public Class BLESignedVariableIntValueElement
    Inherits BLEValueElement(Of Long)

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer, ByVal defaultValue As Long)
      MyBase.New(name, id, defaultValue)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Get binary data
    ''' </summary>
    ''' <param name="endianness">Endianness to be used when creating or binding using binary data</param>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      'Value
      Dim valueBinaryData As Byte() = GetVariableBinaryData(endianness)
      Dim binaryData As Byte()

      Using stream As New MemoryStream()
        'Size
        stream.WriteByte(CByte(valueBinaryData.Length))

        stream.Write(valueBinaryData, 0, valueBinaryData.Length)
        stream.Capacity = CInt(stream.Length)
        binaryData = stream.GetBuffer()
      End Using

      Return binaryData
    End Function

    Public Function GetVariableBinaryData(ByVal endianness As Endianness) As Byte()
      ' The ranges are the signed limits of 8, 16 and 32 bits, checked from narrowest to widest.
      ' Anything outside the 32-bit range falls through to 8 bytes.
      Dim binaryData As Byte() = New Byte() {}
      Dim v As Boolean = True

      If v = (Value.Value >= -128 AndAlso Value.Value <= 127) Then
        binaryData = BinaryConverter.GetBytes(Value.Value, 1, endianness)
      ElseIf v = (Value.Value >= -32768 AndAlso Value.Value <= 32767) Then
        binaryData = BinaryConverter.GetBytes(Value.Value, 2, endianness)
      ElseIf v = (Value.Value >= -2147483648L AndAlso Value.Value <= 2147483647L) Then
        binaryData = BinaryConverter.GetBytes(Value.Value, 4, endianness)
      Else
        binaryData = BinaryConverter.GetBytes(Value.Value, 8, endianness)
      End If

      Return binaryData
    End Function

  End Class

#End Region

#Region "Int64"

  ''' <summary>
  ''' NOT PART OF BLE PROFILE
  ''' </summary>
  <XmlElementName("Int64")>
  Public Class BLESignedInt64ValueElement
    Inherits BLEValueElement(Of Long)

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer, ByVal defaultValue As Long)
      MyBase.New(name, id, defaultValue)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Get binary data
    ''' </summary>
    ''' <param name="endianness">Endianness to be used when creating or binding using binary data</param>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      ' The full Long is always written at a fixed width, with no length byte, unlike the VarInt
      ' form.
      Return BinaryConverter.GetBytes(Value.Value, endianness)
    End Function

  End Class

#End Region

#Region "Int8"

  <XmlElementName("Int8")>
  <ObjectXmlWriter(GetType(BLESignedInt8ValueElementXmlWriter))>
  Public Class BLESignedInt8ValueElement
    Inherits BLEValueElement(Of SByte)

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer, ByVal defaultValue As SByte)
      MyBase.New(name, id, defaultValue)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Get binary data
    ''' </summary>
    ''' <param name="endianness">Endianness to be used when creating or binding using binary data</param>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      ' The SByte is widened to Long and written as exactly one byte, so its output is always 1
      ' byte long.
      Return BinaryConverter.GetBytes(CLng(Value.Value), 1, endianness)
    End Function

  End Class

#End Region

#End Region

End Namespace
