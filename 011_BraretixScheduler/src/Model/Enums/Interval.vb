' Names the two ends of an interval: Start is 0 and End is 1.
Namespace Model.Enums

    Public Enum Interval

        Start = 0
        [End] = 1
    End Enum

End Namespace
