Imports System.IO
Imports System.Collections.Generic
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration
#Region "DynamicArrayProperty"
''' <summary>
''' Represent a read-write collection of values stored in a resource property.
''' The number of elements can vary at run-time.
''' The value is stored sequentially in the binary buffer from the element data.
''' Ex.: 1 UInt32 followed by 1 Byte followed by 1 UInt16...
''' </summary>
''' <remarks>
''' To create a read-only array, you should nest an <see cref="ArrayProperty(Of T)" /> into a <see cref="ComplexProperty(Of T)" />, and then make the nested
''' array read-only by making the nested <see cref="ArrayProperty(Of T)" /> non-visible.
''' </remarks>
''' <typeparam name="T">
''' The type of element to store in the array. The type of the element is used as an example to create new elements of the proper type.
''' Note that the actually class created when SetBinaryData() is called will be the element type itself. For example, if type <see cref="BooleanProperty" /> is used,
''' the array elements created when SetBinaryData() is called will be of type <see cref="BooleanProperty" />, even if the Set/GetBinaryData() works on sequences of <see cref="ByteProperty" />.
''' </typeparam>
Public Class DynamicArrayProperty(Of T As ResourceProperty)
    Inherits ArrayProperty(Of T)
    Implements IList(Of T)

#Region "Private members"
    ''' <summary>
    ''' Upper bound on the element count, enforced by Add.
    ''' </summary>
    Private m_MaximumNumberOfElements As Integer
    Private m_AutoBytePaddingEnabled As Boolean = True
    Private m_PaddingByteValue As Byte = 0
    ''' <summary>
    ''' Elements as of the last Save or SetSerializedValue. Cancel restores this list.
    ''' </summary>
    Private m_SavedElements As New List(Of ResourceProperty)()
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property BinarySize() As Integer
        Get
            If m_AutoBytePaddingEnabled = True Then
                ' With padding, the size is the full capacity regardless of the current count. For
                ' example, 4-byte elements with a maximum of 10 give 40 bytes.
                Return (CType(EmptyElement, ResourceProperty).BinarySize * m_MaximumNumberOfElements)
            Else
                ' Without padding, the size follows only the elements present.
                Return MyBase.BinarySize
            End If
        End Get
    End Property
    Public ReadOnly Property MaximumNumberOfElements() As Integer
        Get
            Return m_MaximumNumberOfElements
        End Get
    End Property
    Public Property AutoBytePaddingEnabled() As Boolean
        Set(value As Boolean)
            m_AutoBytePaddingEnabled = value
        End Set
        Get
            Return m_AutoBytePaddingEnabled
        End Get
    End Property
    Public Property PaddingByteValue() As Byte
        Set(value As Byte)
            m_PaddingByteValue = value
        End Set
        Get
            Return m_PaddingByteValue
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(owner As Object, name As String, initialElementCount As Integer, maximumNumberOfElements As Integer, ParamArray elementConstructorParameters() As Object)
        MyBase.New(owner, name, initialElementCount, elementConstructorParameters)
        m_MaximumNumberOfElements = maximumNumberOfElements
    End Sub
    Public Sub New(owner As Object, name As String, elementType As Type, initialElementCount As Integer, maximumNumberOfElements As Integer, ParamArray elementConstructorParameters() As Object)
        MyBase.New(owner, name, elementType, initialElementCount, elementConstructorParameters)
        m_MaximumNumberOfElements = maximumNumberOfElements
    End Sub
#End Region

#Region "Public methods"
    Public Overloads Sub Add(element As T) Implements ICollection(Of T).Add
        ' Throws once the maximum is reached. For example, with a maximum of 5 the sixth Add
        ' throws.
        If Elements.Count >= m_MaximumNumberOfElements Then
            Throw New ArgumentException("Adding a new element will exceed the maximum number of elements, which is " & CStr(m_MaximumNumberOfElements) & ".")
        End If
        AddNewElement(element)
    End Sub
    Public Shadows Function Remove(element As T) As Boolean Implements ICollection(Of T).Remove
        Me.RemoveExistingElement(element)
        Return True
    End Function
    Public Shadows Sub Clear() Implements ICollection(Of T).Clear
        MyBase.Clear()
    End Sub
    ''' <summary>Adds an element, as Add does.</summary>
    Public Sub AddElement(element As T)
        Add(element)
    End Sub
    ''' <summary>Removes an element, as Remove does.</summary>
    Public Sub RemoveElement(element As T)
        Remove(element)
    End Sub
    ''' <summary>Removes every element, as Clear does.</summary>
    Public Sub ClearElements()
        Clear()
    End Sub
    Public Overrides Sub Save(force As Boolean)
        MyBase.Save(force)
        ' Snapshot taken after the base save, so it matches what was just saved.
        m_SavedElements.Clear()
        For Each elem As ResourceProperty In Elements
            m_SavedElements.Add(elem)
        Next
    End Sub
    Public Overrides Sub Cancel()
        MyBase.Cancel()
        ' Copied first, so removing elements does not alter the collection being enumerated.
        Dim tmp As New List(Of ResourceProperty)()
        For Each elem As ResourceProperty In Elements
            tmp.Add(elem)
        Next
        For Each elem As ResourceProperty In tmp
            Remove(CType(elem, T))
        Next
        ' Re-added through Add, so the maximum element count still applies.
        For Each elem As ResourceProperty In m_SavedElements
            Add(CType(elem, T))
        Next
    End Sub
    Public Overrides Function GetBinaryData(endianness As Endianness) As Byte()
        Using stream As New MemoryStream()
            For Each prop As ResourceProperty In Elements
                prop.WriteBinaryDataToStream(stream, endianness)
            Next
            If m_AutoBytePaddingEnabled AndAlso (Elements.Count < m_MaximumNumberOfElements) Then
                ' Fills up to the full capacity. For example, 3 elements of 4 bytes with a maximum
                ' of 10 write 12 bytes plus 28 padding bytes.
                Dim paddingByteCount As Integer = CInt(((CType(EmptyElement, ResourceProperty).BinarySize) * m_MaximumNumberOfElements) - stream.Length)
                For i As Integer = 0 To paddingByteCount - 1
                    stream.WriteByte(m_PaddingByteValue)
                Next
            End If
            ' Shrinking Capacity to Length makes GetBuffer return exactly the written bytes,
            ' without the stream's spare space.
            stream.Capacity = CInt(stream.Length)
            Return stream.GetBuffer()
        End Using
    End Function
    ''' <Summary>
    ''' Get a Base64 string containing the serialized property value.
    ''' </Summary>
    Public Overrides Function GetSerializedValue() As String
        Dim foundBytes As New List(Of Byte)()
        ' The data is read back in element-sized chunks, and chunks past the elements present
        ' made only of the padding byte are left out. The serialized text therefore holds only real elements.
        Dim singleElementSize As Integer = CType(EmptyElement, ResourceProperty).BinarySize
        Dim temporaryBuffer As Byte() = New Byte(singleElementSize - 1) {}
        Dim content As Byte() = GetBinaryData(Endianness.BigEndian)
        Using stream As New MemoryStream(content)
            While stream.Read(temporaryBuffer, 0, singleElementSize) > 0
                If stream.Position <= GetCurrentBinarySize() OrElse IsPaddingByteArray(temporaryBuffer) = False Then
                    foundBytes.AddRange(temporaryBuffer)
                End If
            End While
        End Using
        Return System.Convert.ToBase64String(foundBytes.ToArray())
    End Function
    ''' <Summary>
    ''' Set the property value from a Base64 string.
    ''' </Summary>
    Public Overrides Sub SetSerializedValue(value As String)
        Dim singleElementSize As Integer = CType(EmptyElement, ResourceProperty).BinarySize
        Dim temporaryBuffer As Byte() = New Byte(singleElementSize - 1) {}
        Dim content As Byte() = System.Convert.FromBase64String(value)
        Clear()
        Using stream As New MemoryStream(content)
            ' One new element is added per element-sized chunk. Going through Add means input
            ' longer than the maximum throws.
            While stream.Read(temporaryBuffer, 0, singleElementSize) > 0
                Add(CreateEmptyElement())
            End While
        End Using
        ' Elements are created before the bytes are applied, so SetBinaryData has an element for
        ' each chunk.
        SetBinaryData(content, Endianness.BigEndian, True)
        ' Snapshot after loading, so a later Cancel returns to the loaded state.
        m_SavedElements.Clear()
        For Each elem As ResourceProperty In Elements
            m_SavedElements.Add(elem)
        Next
    End Sub
    ''' <summary>
    ''' Gets the current size of the property according to the property's elements actually present in the collection,
    ''' and not to the padding bytes. This size can be different than calling the common <see cref="BinarySize" /> property, if padding is present.
    ''' </summary>
    Public Function GetCurrentBinarySize() As Integer
        ' Counts only the elements present, never the padding.
        Return MyBase.BinarySize
    End Function
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Checks if the passed <paramref name="data" /> array only contains the padding value.
    ''' </summary>
    Private Function IsPaddingByteArray(data As Byte()) As Boolean
        ' Padding detection is off when padding is disabled, so every chunk is kept.
        If Not AutoBytePaddingEnabled Then
            Return False
        End If
        For Each value As Byte In data
            If value <> PaddingByteValue Then
                Return False
            End If
        Next
        Return True
    End Function
#End Region

#Region "ICollection(Of T)"
    ''' <summary>
    ''' The collection members are private and reachable only through the interfaces.
    ''' </summary>
    Private Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
        Return Elements.Contains(item)
    End Function
    Private Sub CopyTo(destination As T(), arrayIndex As Integer) Implements ICollection(Of T).CopyTo
        ' Copies Elements.Count items into destination, starting at arrayIndex.
        Array.Copy(DirectCast(Elements, IEnumerable(Of T)).ToArray(), 0, destination, arrayIndex, Elements.Count)
    End Sub
    Private ReadOnly Property Count() As Integer Implements ICollection(Of T).Count
        Get
            Return Elements.Count
        End Get
    End Property
    Private ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of T).IsReadOnly
        Get
            Return False
        End Get
    End Property
    Private Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return DirectCast(Elements, IEnumerable(Of T)).GetEnumerator()
    End Function
    Private Function GetEnumerator2() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return DirectCast(Elements, IEnumerable(Of T)).GetEnumerator()
    End Function
#End Region

#Region "IList(Of T)"
    Private Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf
        Return Elements.IndexOf(item)
    End Function
    Private Sub Insert(index As Integer, item As T) Implements IList(Of T).Insert
    End Sub
    Public Property Item(index As Integer) As T Implements IList(Of T).Item
        Get
            Return CType(Elements(index), T)
        End Get
        Set(value As T)
        End Set
    End Property
    Private Sub RemoveAt(index As Integer) Implements IList(Of T).RemoveAt
        ' Removes by element, using the item at index.
        Remove(Item(index))
    End Sub
#End Region

End Class
#End Region
End Namespace
