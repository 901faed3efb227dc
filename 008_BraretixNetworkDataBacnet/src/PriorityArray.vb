' Holds sixteen priority slots, each a PriorityValue choice. The second constructor fills the
' slots from an AnyValue that holds a plain enumerable, building one PriorityValue per item. The
' query methods scan the slots in order and use the first one that holds a value.
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

<AsnSequence()> Public Class PriorityArray
    Inherits BacnetObject

    ''' <summary>
    ''' AsnArray(16) gives the array sixteen slots. Slot index p stands for priority p + 1, and
    ''' GetEffectivePriority relies on that mapping.
    ''' </summary>
    <AsnArray(16)> Private m_Priorities As New GenericBacnetProperty(Of ObjectPropertyCollection(Of PriorityValue))(Me, "m_Priorities")
    Public ReadOnly Property Priorities As ObjectPropertyCollection(Of PriorityValue)
        Get
            Return m_Priorities.Value
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Each item is classified by AsnUtils and stored in the matching PriorityValue member, then
    ''' appended, so item order becomes slot order. If anyValue.Value is not enumerable, no slots
    ''' are added.
    ''' </summary>
    Public Sub New(anyValue As AnyValue)
        MyBase.New()

        If TypeOf anyValue.Value Is IEnumerable Then
            '  Read unordered collection
            For Each item As Object In CType(anyValue.Value, IEnumerable)
                Dim priority As New PriorityValue
                Dim valueType As AsnPrimitiveType = AsnUtils.GetValueAsnPrimitiveType(item)
                Select Case valueType
                    Case AsnPrimitiveType.BitString : priority.BitString = CType(item, BitString(Of Int32))
                    Case AsnPrimitiveType.Boolean : priority.Boolean = CType(item, Boolean)
                    Case AsnPrimitiveType.CharacterString : priority.CharacterString = CType(item, String)
                    Case AsnPrimitiveType.Date : priority.Date = CType(item, DateInfo)
                    Case AsnPrimitiveType.Double : priority.Double = CType(item, Double)
                    Case AsnPrimitiveType.Enumerated : priority.Enumerated = CType(item, UInt32)
                    Case AsnPrimitiveType.ObjectIdentifier : priority.ObjectId = CType(item, ObjectIdentifier)
                    Case AsnPrimitiveType.OctetString : priority.OctetString = CType(item, Byte())
                    Case AsnPrimitiveType.Real : priority.Real = CType(item, Single)
                    Case AsnPrimitiveType.SignedInteger : priority.Signed = CType(item, Int32)
                    Case AsnPrimitiveType.Time : priority.Time = CType(item, TimeInfo)
                    Case AsnPrimitiveType.UnsignedInteger : priority.Unsigned = CType(item, UInt32)
                    ' For any unrecognised type, the Null member is marked as present instead, so
                    ' the slot still exists but HasValue reports False for it.
                    Case Else : priority.NullProperty.IsNull = False
                End Select
                Priorities.Add(priority)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the 1-based priority of the first slot that holds a value, or -1 if there is none.
    ''' For example, slots 1 to 7 holding Null and slot 8 holding a Real gives 8.
    ''' </summary>
    Public Function GetEffectivePriority() As Int32
        For p As Int32 = 0 To Priorities.Count - 1
            Dim priority As PriorityValue = Priorities(p)
            If priority.HasValue Then
                Return p + 1
            End If
        Next p

        Return -1
    End Function

    ''' <summary>
    ''' As GetEffectivePriority, but gives defaultPriority when every slot is Null.
    ''' </summary>
    Public Function GetEffectivePriority(ByVal defaultPriority As Int32) As Int32
        ' The -1 sentinel from the overload without arguments is what triggers the fallback here.
        Dim priority As Int32 = Me.GetEffectivePriority()
        Return If(priority = -1, defaultPriority, priority)
    End Function

    ''' <summary>
    ''' Returns Nothing when every slot is Null or there are no slots.
    ''' </summary>
    Public Function GetEffectiveValue() As Object
        For Each priority As PriorityValue In Priorities
            If priority.HasValue Then ' the first slot holding a value (a relinquished slot holds the Null choice)
                Return priority.GetEffectiveValueProperty.Value
            End If
        Next

        Return Nothing
    End Function
End Class
