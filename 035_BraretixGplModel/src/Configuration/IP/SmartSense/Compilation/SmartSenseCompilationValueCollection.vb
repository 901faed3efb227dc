' Holds the compilation values of one build, at most one entry per value index, and records which
' modules use each value. AddValue is the usual entry point: it finds an existing entry by index
' and adds the module to it, or creates and appends a new entry. Add accepts prebuilt entries but
' throws on a second entry whose index is already present. The queries split entries into
' static-internal and system-dynamic groups or select them by module, all reading the same list in
' insertion order.
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite

Namespace Configuration.IP.SmartSense.Compilation
    <XmlElementName("Values")> _
    <ObjectXmlWriter(GetType(SmartSenseCompilationValueCollectionXmlWriter))> _
    Public Class SmartSenseCompilationValueCollection
        Implements ICollection(Of SmartSenseCompilationValue), IWritableObject
#Region "Members"
        Private m_Elements As New List(Of SmartSenseCompilationValue)


#End Region  ' Members

        Public Sub New()
        End Sub

#Region "Properties"
        Public ReadOnly Property StaticInternalValues() As IEnumerable(Of SmartSenseCompilationValue)
            Get
                ' Lazy Where, so the result is evaluated again on each enumeration and reflects
                ' later additions. Changing the list while enumerating makes the List enumerator
                ' throw. Every entry needs a non-Nothing Value, or the lambda throws
                ' NullReferenceException.
                Return m_Elements.Where(Function(e) e.Value.IsStaticInternal)
            End Get
        End Property
        ''' <summary>
        ''' The exact complement of StaticInternalValues, so each entry appears in exactly one of
        ''' the two groups.
        ''' </summary>
        Public ReadOnly Property SystemDynamicValues() As IEnumerable(Of SmartSenseCompilationValue)
            Get
                Return m_Elements.Where(Function(e) Not e.Value.IsStaticInternal)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationValue).Count
            Get
                Return m_Elements.Count
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationValue).IsReadOnly
            Get
                Return False
            End Get
        End Property
#End Region ' Properties


#Region "Methods"
        Public Sub Add(ByVal element As SmartSenseCompilationValue) Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationValue).Add
            If element Is Nothing Then
                Throw New ArgumentNullException("element", "Collection element cannot be null")
            End If

            ' Adding an entry that is already in the list does nothing instead of throwing.
            If Contains(element) Then Exit Sub
            ' Uniqueness is by index. For example, with an entry for index 5 already stored,
            ' adding a different wrapper whose value also has index 5 throws
            ' InvalidOperationException.
            Dim otherVal As SmartSenseCompilationValue = m_Elements.FirstOrDefault(Function(e) e.Value.Index = element.Value.Index)
            If otherVal IsNot Nothing AndAlso otherVal IsNot element Then
                Throw New InvalidOperationException("Invalid compilation value duplicate.")
            End If
            m_Elements.Add(element)
        End Sub

        Public Function AddValue(ByVal value As SmartSenseValue, ByVal [module] As SmartSenseModuleResource) As SmartSenseCompilationValue
            ' value must not be Nothing, because its Index is read here.
            Dim otherVal As SmartSenseCompilationValue = m_Elements.FirstOrDefault(Function(v) v.Value.Index = value.Index)

            ' For example, AddValue(v, moduleA) and then AddValue(w, moduleB), where v and w both
            ' have index 3, return the same entry with Modules {moduleA, moduleB}. w is never
            ' stored; the entry keeps wrapping v.
            If otherVal IsNot Nothing Then
                otherVal.Modules.Add([module])
                Return otherVal
            Else
                ' New compilation value
                Dim compVal As New SmartSenseCompilationValue(value)
                compVal.Modules.Add([module])
                m_Elements.Add(compVal)

                Return compVal
            End If
        End Function ' AddValue

        Public Sub Clear() Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationValue).Clear
            m_Elements.Clear()
        End Sub

        Public Function Remove(ByVal element As SmartSenseCompilationValue) As Boolean Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationValue).Remove
            Return m_Elements.Remove(element)
        End Function

        Public Function Contains(ByVal element As SmartSenseCompilationValue) As Boolean Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationValue).Contains
            Return m_Elements.Contains(element)
        End Function

        ''' <summary>
        ''' Gets the compilation value for a given SmartSenseValue. 
        ''' </summary>
        ''' <param name="value">The SmartSenseValue.</param>
        ''' <returns>The compilation instances.</returns>
        Public Function GetCompilationValue(ByVal value As SmartSenseValue) As SmartSenseCompilationValue
            ' Matches by reference, not by index. A different SmartSenseValue object with the same
            ' index returns Nothing, even though AddValue would have merged it into the stored
            ' entry.
            Return m_Elements.FirstOrDefault(Function(v) v.Value Is value)
        End Function

        ''' <summary>
        ''' Gets the values of a specific module.
        ''' </summary>
        ''' <param name="module">The module.</param>
        ''' <returns>The compilation values.</returns>
        Public Function GetModuleCompilationValues(ByVal [module] As SmartSenseModuleResource) As List(Of SmartSenseCompilationValue)
            ' Returns a new list, so later changes to the collection do not affect it. It is empty
            ' when no entry lists the module.
            Return m_Elements.Where(Function(e) e.Modules.Contains([module])).ToList()
        End Function

        Public Sub CopyTo(ByVal array() As SmartSenseCompilationValue, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationValue).CopyTo
            m_Elements.CopyTo(array, arrayIndex)
        End Sub

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of SmartSenseCompilationValue) Implements System.Collections.Generic.IEnumerable(Of SmartSenseCompilationValue).GetEnumerator
            Return m_Elements.GetEnumerator()
        End Function

        Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return m_Elements.GetEnumerator()
        End Function
#End Region  ' Methods
    End Class
End Namespace
