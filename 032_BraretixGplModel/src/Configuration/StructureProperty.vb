' Base for properties built from an ordered list of child properties, which subclasses fill
' through AddNewElement, RemoveExistingElement and Clear. The binary form is the bytes of each
' child whose IncludeInBinaryStream is set, written one after another in list order. Reading
' consumes the same children in the same order from one stream, so both directions must see the
' same list. The text form is Base64 of the big-endian binary form, and Save, Cancel and
' HasChanged pass through to every child.
Imports System.Collections.ObjectModel
Imports System.IO
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration

    ''' <summary>
    ''' A structure property does not represent a simple scalar value but a more complex data type
    ''' made of other properties.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("Name: {Name}, Type: {GetType().Name}, ElementCount: {Elements.Count}")> _
    Public MustInherit Class StructureProperty
        Inherits ResourceProperty

        #Region "Private members"

        Private m_Elements As New List(Of ResourceProperty)
        ''' <summary>
        ''' A read-only view over m_Elements; it is also what GetValue returns as this property's
        ''' value.
        ''' </summary>
        Private m_ReadOnlyElements As New ReadOnlyCollection(Of ResourceProperty)(m_Elements)

        #End Region

        #Region "Public properties"

        Public Overrides ReadOnly Property BinarySize() As Integer
            Get
                ' Sums only the children included in the binary stream, which matches what
                ' GetBinaryData writes.
                Dim size As Integer
                For Each element As ResourceProperty In Me.m_Elements
                    If element.IncludeInBinaryStream Then
                        size += element.BinarySize
                    End If
                Next
                Return size
            End Get
        End Property

        Public ReadOnly Property Elements() As ReadOnlyCollection(Of ResourceProperty)
            Get
                Return Me.m_ReadOnlyElements
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType() As Type
            Get
                Return Me.m_ReadOnlyElements.GetType()
            End Get
        End Property

        Public Overrides ReadOnly Property Properties() As Braretix.Shared.Properties.ObjectPropertyCollection(Of Braretix.Shared.Properties.ObjectProperty)
            Get
                ' Built anew on every read, so adding to it does not add elements.
                Dim objPropCollection = New Braretix.Shared.Properties.ObjectPropertyCollection(Of Braretix.Shared.Properties.ObjectProperty)
                For Each element In Elements
                    objPropCollection.Add(element)
                Next
                Return objPropCollection
            End Get
        End Property

        #End Region

        #Region "Constructor"

        Protected Sub New(ByVal owner As Object, ByVal name As String)
            MyBase.New(owner, name)
        End Sub

        #End Region

        #Region "Public methods"

        Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
            Using stream As New MemoryStream()
                For Each p As ResourceProperty In Me.m_Elements
                    Me.WriteElementBinaryData(p, stream, endianness)
                Next
                ' GetBuffer returns the whole underlying buffer, which can be longer than the data
                ' written. Shrinking Capacity to Length first makes the returned array exactly the
                ' written bytes.
                stream.Capacity = CInt(stream.Length)
                Return stream.GetBuffer()
            End Using
        End Function

        ''' <summary>
        ''' Overridable so that a subclass can change how a single child is written; by default,
        ''' excluded children are skipped.
        ''' </summary>
        Protected Overridable Sub WriteElementBinaryData(ByVal element As ResourceProperty, ByVal stream As MemoryStream, ByVal endianness As Endianness)
            If element.IncludeInBinaryStream Then
                element.WriteBinaryDataToStream(stream, endianness)
            End If
        End Sub

        Public Overrides Sub SetBinaryData(ByVal data() As Byte, ByVal endianness As Endianness, ByVal saveAfter As Boolean)
            Using stream As New MemoryStream(data)
                For Each p As ResourceProperty In Me.m_Elements
                    If p.IncludeInBinaryStream Then
                        ' Each child reads its own bytes from the shared stream position, so the
                        ' children's order and sizes must match the data. saveAfter is passed on
                        ' to each child.
                        p.ReadBinaryDataFromStream(stream, endianness, saveAfter)
                    End If
                Next
            End Using
        End Sub

        Public Overrides Function GetSerializedValue() As String
            Return Convert.ToBase64String(Me.GetBinaryData(Endianness.BigEndian))
        End Function

        Public Overrides Sub SetSerializedValue(ByVal value As String)
            Dim data As Byte() = Convert.FromBase64String(value)
            Me.SetBinaryData(data, Endianness.BigEndian, True)
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            For Each p As ResourceProperty In Me.m_Elements
                ' force is handed on unchanged to every child.
                p.Save(force)
            Next
        End Sub

        Public Overrides Sub Cancel()
            For Each p As ResourceProperty In Me.m_Elements
                p.Cancel()
            Next
        End Sub

        Public Overrides Function HasChanged() As Boolean
            For Each p As ResourceProperty In Me.m_Elements
                ' Stops at the first changed child.
                If p.HasChanged() Then
                    Return True
                End If
            Next
            Return False
        End Function

        #End Region

        #Region "Protected methods"

        Protected Overrides Function GetValue() As Object
            Return Me.m_ReadOnlyElements
        End Function

        ''' <summary>
        ''' Empty: values change only through the children.
        ''' </summary>
        Protected Overrides Sub SetValue(ByVal value As Object)
        End Sub

        Public Overrides Sub FastSetValue(ByVal value As Object)
        End Sub

        Protected Sub AddNewElement(ByVal element As ResourceProperty)
            Me.m_Elements.Add(element)
        End Sub

        Protected Sub RemoveExistingElement(ByVal element As ResourceProperty)
            Me.m_Elements.Remove(element)
        End Sub

        Protected Sub Clear()
            Me.m_Elements.Clear()
        End Sub

        ''' <summary>
        ''' Case-insensitive; the first matching child wins, and Nothing comes back when none
        ''' matches.
        ''' </summary>
        Protected Function GetElement(ByVal elementName As String) As ResourceProperty
            For Each element In Me.m_Elements
                If String.Equals(element.Name, elementName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return element
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The element of the given name as the element type its caller knows, or Nothing.
        ''' </summary>
        Protected Function GetElement(Of T As ResourceProperty)(ByVal elementName As String) As T
            ' DirectCast passes Nothing through but throws InvalidCastException when the child
            ' found is of another type.
            Return DirectCast(GetElement(elementName), T)
        End Function

        #End Region

    End Class

End Namespace
