Namespace Graphics.TrendLog
#Region "NumericHorizontalAxisInfo"
    ''' <summary>
    ''' Represents a kind of horizontal axis using numeric values.
    ''' </summary>
    Public Class NumericHorizontalAxisInfo
        Inherits HorizontalAxisInfo

#Region "Constructors"
        ''' <summary>
        ''' Base constructor.
        ''' </summary>
        ''' <param name="owner">Current corresponding a TrendLogManager object.</param>
        ''' <param name="name">Name of object.</param>
        ''' <param name="color">Color of the object.</param>
        ''' <param name="lineColor">Color of the grid lines.</param>
        ''' <param name="font">Font used to print labels.</param>
        ''' <param name="startValue">Start value.</param>
        ''' <param name="valueLength">Distance between the startValue and the endValue in the grid.</param>
        Friend Sub New(owner As TrendLogManager, name As String, color As Color, lineColor As Color, font As Font, startValue As Single, valueLength As Single)
            MyBase.New(owner, name, color, lineColor, font, startValue, valueLength)
        End Sub

        ''' <summary>
        ''' Constructor with only 6 necessary parameters
        ''' </summary>
        ''' <param name="owner">Current corresponding a TrendLogManager object.</param>
        ''' <param name="name">Name of object.</param>
        ''' <param name="color">Color of the object.</param>
        ''' <param name="font">Font used to print labels.</param>
        ''' <param name="startValue">Start value.</param>
        ''' <param name="valueLength">Distance between the startValue and the endValue in the grid.</param>
        Public Sub New(owner As TrendLogManager, name As String, color As Color, font As Font, startValue As Single, valueLength As Single)
            ' Grid lines default to the owner's BackLineColor.
            Me.New(owner, name, color, owner.BackLineColor, font, startValue, valueLength)
        End Sub
#End Region

#Region "Functions"
        ''' <summary>
        ''' Gets value displayed on the axis.
        ''' </summary>
        ''' <param name="value">Current value of the axis.</param>
        ''' <returns>string array.</returns>
        Public Overrides Function GetValueName(value As Single) As String()
            ' The second element is the secondary mark label. A numeric axis never has one, so it
            ' stays empty.
            Return New String() {GetFormatedValue(value, Settings.Format), ""}
        End Function

        ''' <summary>
        ''' Gets value displayed on the axis.
        ''' </summary>
        ''' <param name="value">Current value of the axis.</param>
        ''' <param name="precision">Precision of the current value of the axis.</param>
        ''' <returns>string.</returns>
        Public Overrides Function GetValueName(value As Single, precision As Integer) As String
            ' The caller's precision is added to Settings.Precision, so it counts extra digits
            ' rather than an absolute digit count.
            Return GetFormatedValue(value, precision + Settings.Precision, Settings.Format)
        End Function

        ''' <summary>
        ''' Gets the value full name of the axis.
        ''' </summary>
        ''' <param name="value">Current value of the axis.</param>
        ''' <returns>string.</returns>
        Public Overrides Function GetValueFullName(value As Single) As String
            ' The full name shows two more digits than the axis labels.
            Return GetValueName(value, 2)
        End Function
#End Region
    End Class

#End Region
End Namespace
