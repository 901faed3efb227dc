' Assigns each SmartSense value to a numbered register and writes those assignments to XML. The
' collection constructor sorts values by Index; ordinary values keep their own Index as register
' number, while dynamic and static-system values are packed into consecutive registers starting
' right after the reserved block. Lookups find a register by value reference or by value Index.
' The collection writer adds the two register-limit attributes to the element written by the
' generic collection writer, and the per-register writer records the register number next to the
' value's Index.
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Configuration.IP.SmartSense.Compilation
    <XmlElementName("ValueRegisters")>
    <ObjectXmlWriter(GetType(SmartSenseCompilationValueRegisterCollectionXmlWriter))>
    Public Class SmartSenseCompilationValueRegisterCollection
        Implements IEnumerable(Of SmartSenseCompilationValueRegister), IWritableObject

        ''' <summary>
        ''' Size of the reserved block; the first dynamic or static-system value gets this register
        ''' number.
        ''' </summary>
        Public ReadOnly Property MaximumNumberOfReservedRegisters As Integer
            Get
                Return 10
            End Get
        End Property

        ''' <summary>
        ''' Only written to XML, as the reservedDynamic attribute; this class does not check against
        ''' it.
        ''' </summary>
        Public ReadOnly Property MaximumNumberOfUnreservedRegisters As Integer
            Get
                Return 190
            End Get
        End Property

        Private m_Elements As New List(Of SmartSenseCompilationValueRegister)

        Sub New(values As IEnumerable(Of SmartSenseValue))
            ' Sorting a copy leaves the caller's sequence in its original order.
            Dim orderedValues As New List(Of SmartSenseValue)(values)
            orderedValues.Sort(Function(item1 As SmartSenseValue, item2 As SmartSenseValue)
                                   Return item1.Index.CompareTo(item2.Index)
                               End Function)

            ' Example: values with Index 3 (ordinary), 5 (dynamic) and 7 (static system) get
            ' registers 3, 10 and 11 in that order.
            Dim staticInternalRegisterIndex As Integer = Me.MaximumNumberOfReservedRegisters
            For Each value In orderedValues
                Dim registerIndex As Integer = value.Index
                If (value.IsDynamic OrElse value.IsStaticSystem) Then
                    registerIndex = staticInternalRegisterIndex
                    staticInternalRegisterIndex += 1
                End If

                m_Elements.Add(New SmartSenseCompilationValueRegister(registerIndex, value))
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of SmartSenseCompilationValueRegister) Implements IEnumerable(Of SmartSenseCompilationValueRegister).GetEnumerator
            Return m_Elements.GetEnumerator()
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Elements.GetEnumerator()
        End Function

        Public Function GetRegisterFromValue(value As SmartSenseValue) As SmartSenseCompilationValueRegister
            ' Matches by reference, so a different instance with the same Index returns Nothing.
            Return m_Elements.FirstOrDefault(Function(e As SmartSenseCompilationValueRegister) e.Value Is value)
        End Function

        Public Function GetRegisterFromValueIndex(valueIndex As Integer) As SmartSenseCompilationValueRegister
            ' Matches by Index and returns the first match in sorted order.
            Return m_Elements.FirstOrDefault(Function(e As SmartSenseCompilationValueRegister) e.Value.Index = valueIndex)
        End Function

        ''' <summary>
        ''' Returns -1 for a null value or when no register has that Index; the lookup goes by
        ''' Index, not by reference.
        ''' </summary>
        Public Function GetValueRegisterIndex(value As SmartSenseValue) As Integer
            If value Is Nothing Then Return -1

            Dim register As SmartSenseCompilationValueRegister = Me.GetRegisterFromValueIndex(value.Index)
            If register Is Nothing Then Return -1

            Return register.Index
        End Function
    End Class

    Public Class SmartSenseCompilationValueRegisterCollectionXmlWriter
        Inherits GenericCollectionXmlWriter(Of SmartSenseCompilationValueRegister)

        Public Shadows Property ObjectToWrite As SmartSenseCompilationValueRegisterCollection
            Get
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseCompilationValueRegisterCollection)
            End Get
            Set(value As SmartSenseCompilationValueRegisterCollection)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(SmartSenseCompilationValueRegisterCollection).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Function InternalWriteToXmlNode(node As XmlNode, createContainerNode As Boolean) As XmlNode
            Dim writtenNode = MyBase.InternalWriteToXmlNode(node, createContainerNode)
            ' The attributes are added after the base writer has produced the collection node, so
            ' they go on the node it returns.
            XmlTools.SetAttributeValue("reservedStatic", writtenNode, Me.ObjectToWrite.MaximumNumberOfReservedRegisters)
            XmlTools.SetAttributeValue("reservedDynamic", writtenNode, Me.ObjectToWrite.MaximumNumberOfUnreservedRegisters)

            Return writtenNode
        End Function
    End Class

    Public Class SmartSenseCompilationValueRegisterXmlWriter
        Inherits SmartSenseObjectGenericXmlWriter(Of SmartSenseCompilationValueRegister)

        Protected Overrides Function InternalWriteToXmlNode(node As XmlNode, createContainerNode As Boolean) As XmlNode
            ' When createContainerNode is False, the attributes are written straight onto the
            ' given node.
            Dim writtenNode As XmlNode = If(createContainerNode, XmlTools.AppendElement(node, "ValueRegister"), node)
            XmlTools.SetAttributeValue("index", writtenNode, Me.ObjectToWrite.Index)
            XmlTools.SetAttributeValue("valueId", writtenNode, Me.ObjectToWrite.Value.Index)

            Return writtenNode
        End Function
    End Class

    Public Class SmartSenseCompilationValueXmlWriter
        Inherits SmartSenseObjectGenericXmlWriter(Of SmartSenseCompilationValue)

        Protected Overrides Function InternalWriteToXmlNode(node As XmlNode, createContainerNode As Boolean) As XmlNode
            ' Writing is handed entirely to the writer for the wrapped Value, and the
            ' createContainerNode flag is not passed on.
            Return ObjectXmlHelper.WriteToXmlNode(Me.ObjectToWrite.Value, node)
        End Function
    End Class
End Namespace
