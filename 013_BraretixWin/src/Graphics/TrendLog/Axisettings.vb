Imports System.Windows.Forms
Imports Braretix.Win.Graphics.TrendLog.Events

Namespace Graphics.TrendLog
    ''' <summary>
    ''' Axis Settings. 
    ''' </summary>
    Public Class Axisettings
        ''' <summary>
        ''' Step between two axis marks, in source units.
        ''' </summary>
        Private m_StepValue As Single

        ''' <summary>
        ''' Format of how intersecting lines with axis should be displayed.
        ''' </summary>
        Private m_Format As String

        ''' <summary>
        ''' The decimal precision in case the value is a float or decimal number
        ''' </summary>
        Private m_Precision As Integer
        ''' <summary>
        ''' Precision is capped at this value. Lower values, including negatives, are stored
        ''' unchanged.
        ''' </summary>
        Private Const MaximumPrecision As Integer = 6
        Private m_Owner As AxisInfo

        ''' <summary>
        ''' Step between two axis marks. This value is initialized to default value each time the axis
        ''' source bounds are changed, to allow a default associated behavior.
        ''' </summary>
        Public Property StepValue() As Single
            Get
                Return m_StepValue
            End Get
            Set(ByVal value As Single)
                If m_StepValue = value Then Return
                m_StepValue = value
            End Set
        End Property

        ''' <summary>
        ''' The decimal precision in case the value is a float or decimal number
        ''' </summary>
        Public Property Precision() As Integer
            Get
                Return m_Precision
            End Get
            Set(ByVal value As Integer)
                ' Only an upper bound is applied: 9 is stored as 6, while -1 is kept as -1.
                m_Precision = Math.Min(MaximumPrecision, value)
            End Set
        End Property

        ''' <summary>
        ''' Location of the axis
        ''' </summary>
        Public Property Location As Single
        ''' <summary>
        ''' Max number of chars to display in an axis
        ''' </summary>
        ''' <remarks> Used to automatically provide enough space for displaying the largest name</remarks>
        Public Property MaximumNameLength As Single
        Public Property Owner As AxisInfo
            Get
                Return m_Owner
            End Get
            Set(ByVal value As AxisInfo)
                m_Owner = value
            End Set
        End Property

        ''' <summary>
        ''' Format of how intersecting lines with axis should be displayed.
        ''' </summary>
        Public Property Format As String
            Get
                Return m_Format
            End Get
            Set(ByVal value As String)
                ' Null or empty formats are stored, but only a non-empty format is reported to the
                ' owner as a "Format" change in the Axis group.
                m_Format = value
                If Not String.IsNullOrEmpty(value) Then
                    Owner.OnReceivingPropertyChanged(Me, New PropertyChangedArgs(Me, value, "", "Format", TrendLog.Group.Axis))
                End If
            End Set
        End Property

        Public Sub New(ByVal owner As AxisInfo)
            Me.Owner = owner
        End Sub

        ''' <summary>
        ''' Grows the stored length and never shrinks it: with 40 stored, minLength 55 gives 55 and
        ''' minLength 30 leaves 40.
        ''' </summary>
        Public Function GetMaxNameLength(ByVal minLength As Single) As Single
            MaximumNameLength = Math.Max(MaximumNameLength, minLength)
            Return MaximumNameLength
        End Function

        ''' <summary>
        ''' Actualize the axis line (regions and line values).
        ''' </summary>
        Public Sub SetLinesData(ByVal startingValue As Single, ByVal count As Integer, ByVal startValue As Single, ByVal endvalue As Single)
            Location = startingValue
            Dim nameSize As Single = Single.MinValue
            ' Pixel width of the widest mark label between startValue and endvalue, using the
            ' owner's font. This replaces MaximumNameLength rather than growing it. If no mark
            ' points are returned, the result is Single.MinValue.
            For Each p As Single In Owner.GetAxisMarkPoints(startValue, endvalue, count)
                Dim markstring As String = Owner.GetValueName(p)(0)
                nameSize = Math.Max(nameSize, CSng(TextRenderer.MeasureText(Owner.GetValueName(p)(0), Owner.Font).Width))
            Next
            MaximumNameLength = nameSize
        End Sub

    End Class
End Namespace
