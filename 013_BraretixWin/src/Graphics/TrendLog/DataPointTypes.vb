Namespace Graphics.TrendLog
''' <summary>
''' Identifies the type of a DataPoint.
''' </summary>
Public Enum DataPointTypes

    ''' <summary>
    ''' Each member names its log point class through TypeAttribute.
    ''' </summary>
    <TypeAttribute(GetType(NumericLogPoint))>
    Numeric

    <TypeAttribute(GetType(DateTimeLogPoint))>
    DateTime

End Enum

End Namespace
