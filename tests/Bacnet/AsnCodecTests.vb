' Checks the BACnet ASN.1 codec by encoding values with AsnEncoder and decoding them with
' AsnDecoder, both as round trips and against fixed byte strings. Primitive and structured values
' go through RoundTrip, which decodes with the runtime type of the value it encoded. The
' byte-level tests pin application and context tag octets, the opening and closing tags of a
' weekly schedule and a priority array's null slots. The last test hands an untyped AnyValue to
' AsnUtils.DecodeAnyValue with an object property reference, so the property decides the decoded
' type.
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Asn

''' <summary>ASN.1 encoding and decoding of BACnet values (AsnEncoder / AsnDecoder).</summary>
Public Class AsnCodecTests

    ''' <summary>
    ''' Decodes with the runtime type of the encoded value, so the value must not be Nothing and its
    ''' type must be one AsnDecoder can read back.
    ''' </summary>
    Private Shared Function RoundTrip(value As Object) As Object
        Return AsnDecoder.Decode(value.GetType(), AsnEncoder.Encode(value))
    End Function

    <Fact>
    Public Sub PrimitiveValuesComeBackAfterEncoding()
        Assert.Equal(72UI, Convert.ToUInt32(RoundTrip(72UI)))
        Assert.Equal(-200, Convert.ToInt32(RoundTrip(-200)))
        Assert.Equal(72.5F, RoundTrip(72.5F))
        Assert.Equal(1.5R, RoundTrip(1.5R))
        Assert.Equal(True, RoundTrip(True))
        Assert.Equal("Zone 1", RoundTrip("Zone 1"))
        Assert.Equal(New Byte() {1, 2, 3}, RoundTrip(New Byte() {1, 2, 3}))
        Assert.Equal(EventState.Offnormal, RoundTrip(EventState.Offnormal))

        Dim id = DirectCast(RoundTrip(New ObjectIdentifier(ObjectType.AnalogInput, 5)), ObjectIdentifier)
        Assert.Equal(ObjectType.AnalogInput, id.ObjectType)
        Assert.Equal(5, id.InstanceId)

        Dim day = DirectCast(RoundTrip(New DateInfo(2024, 3, 15, DayOfWeek.Friday)), DateInfo)
        Assert.Equal({2024, 3, 15}, {day.Year, day.Month, day.Day})
        Dim time = DirectCast(RoundTrip(New TimeInfo(13, 30, 5, 0)), TimeInfo)
        Assert.Equal({13, 30, 5}, {time.Hour, time.Minute, time.Second})
    End Sub

    <Fact>
    Public Sub EncodingFollowsTheBacnetApplicationTags()
        ' Clause 20.2: Unsigned 72, REAL 72.0 and an analog-input,5 object identifier.
        Assert.Equal(New Byte() {&H21, &H48}, AsnEncoder.Encode(72UI))
        ' 0x44 is application tag 4 (REAL) with length 4, followed by the IEEE 754 single for
        ' 72.0, 0x42900000.
        Assert.Equal(New Byte() {&H44, &H42, &H90, 0, 0}, AsnEncoder.Encode(72.0F))
        Assert.Equal(72.0F, AsnDecoder.Decode(GetType(Single), New Byte() {&H44, &H42, &H90, 0, 0}))
        ' 0xC4 is application tag 12 with length 4; the 32 bits hold the object type in the top 10
        ' bits and the instance in the low 22, so 0x00000005 is type 0, instance 5.
        Dim id = DirectCast(AsnDecoder.Decode(GetType(ObjectIdentifier), New Byte() {&HC4, 0, 0, 0, 5}), ObjectIdentifier)
        Assert.Equal(ObjectType.AnalogInput, id.ObjectType)
        Assert.Equal(5, id.InstanceId)
    End Sub

    <Fact>
    Public Sub AnEightByteUnsignedPastTheSignedRangeIsDecoded()
        ' Unsigned (application tag 2, length 8 in the next byte) of 2^63 + 1, a counter's value.
        Assert.Equal(9223372036854775809UL, AsnDecoder.Decode(GetType(UInt64), New Byte() {&H25, 8, &H80, 0, 0, 0, 0, 0, 0, 1}))
    End Sub

    <Fact>
    Public Sub ConstructedValueUsesContextTagsAndComesBack()
        Dim reference As New ObjectPropertyReference(New ObjectIdentifier(ObjectType.AnalogValue, 7), PropertyIdentifier.PresentValue, 3)
        Dim bytes = AsnEncoder.Encode(reference)
        ' 0x0C is context tag 0 with length 4: 0x00800007 is object type 2 shifted left 22 bits
        ' plus instance 7; 0x19 and 0x29 are context tags 1 and 2 of length 1, holding property
        ' 0x55 and array index 3.
        Assert.Equal(New Byte() {&HC, 0, &H80, 0, 7, &H19, &H55, &H29, 3}, bytes)

        Dim back = DirectCast(AsnDecoder.Decode(GetType(ObjectPropertyReference), bytes), ObjectPropertyReference)
        Assert.Equal(7, back.ObjectIdentifier.InstanceId)
        Assert.Equal(PropertyIdentifier.PresentValue, back.PropertyIdentifier)
        Assert.Equal(3, back.PropertyArrayIndex)
    End Sub

    <Fact>
    Public Sub APriorityArraysEmptySlotsEncodeAsNull()
        Dim slots As New PriorityArray()
        For slot = 1 To 16
            slots.Priorities.Add(New PriorityValue())
        Next
        ' Index 7 is the eighth slot, so 7 Null octets (0x00) come before REAL 42.0 (0x42280000)
        ' and 8 come after it, 16 values in all.
        slots.Priorities(7).Real = 42.0F
        Dim expected = Enumerable.Repeat(CByte(0), 7).Concat(New Byte() {&H44, &H42, &H28, 0, 0}).Concat(Enumerable.Repeat(CByte(0), 8))
        Assert.Equal(expected.ToArray(), AsnEncoder.Encode(slots))
    End Sub

    <Fact>
    Public Sub WeeklyScheduleIsSevenTaggedDays()
        Dim week As New WeekSchedule()
        For i As Integer = 0 To 6
            Dim day As New DailySchedule()
            day.DaySchedule.Add(New TimeValue() With {.Time = New TimeInfo(8, i, 0, 0), .Value = CUInt(i)})
            week.DaySchedules.Add(day)
        Next

        Dim bytes = AsnEncoder.Encode(week)
        ' 0x0E opens context tag 0 for the first day; inside, 0xB4 is application tag 11 (Time)
        ' holding 08:00:00.00 and 0x21 0 is the unsigned value 0, and 0x0F closes the tag.
        Assert.Equal(New Byte() {&HE, &HB4, 8, 0, 0, 0, &H21, 0, &HF}, bytes.Take(9).ToArray())

        Dim back = DirectCast(AsnDecoder.Decode(GetType(WeekSchedule), bytes), WeekSchedule)
        Assert.Equal(7, back.DaySchedules.Count)
        ' Day i was given minute i, so the seventh day decodes with minute 6.
        Assert.Equal(6, back.DaySchedules(6).DaySchedule(0).Time.Minute)
    End Sub

    <Fact>
    Public Sub PropertyMappedToAComplexTypeIsDecodedAsThatType()
        ' event-time-stamps read as an AnyValue: three sequence numbers (context tag 1).
        Dim value = DirectCast(AsnDecoder.Decode(GetType(AnyValue), New Byte() {&H19, 5, &H19, 6, &H19, 7}), AnyValue)
        Dim reference As New ObjectPropertyReference(New ObjectIdentifier(ObjectType.AnalogInput, 1), PropertyIdentifier.EventTimeStamps)

        ' DecodeAnyValue picks the type from the reference's property, so the three context-tag-1
        ' values come back as a list of TimeStamp.
        Dim stamps = DirectCast(AsnUtils.DecodeAnyValue(reference, value), IList)
        Assert.Equal(3, stamps.Count)
        Assert.IsType(Of TimeStamp)(stamps(0))
    End Sub

End Class
