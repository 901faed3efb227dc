' Base class for the scroll bars of a trend-log axis. It keeps a pixel scroll position clamped
' between Minimum and Maximum. UpdateParameters derives that range from how far the axis' source
' length, once mapped to pixels, exceeds the on-screen target length. Changes to Value and
' StartScrollPoint go through OnPropertyChanging, which raises PropertyChanged only when
' Manager.OnPropertyChanging reports a change. The class handles its own event to raise
' ValueChanged, or to snapshot BackupValue at the start of a drag. Subclasses draw and hit-test in
' Paint, Click and Move, using Length, Ratio, Bounds and Region.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Imports Braretix.Win.Object
Imports Braretix.Win.Tools
Imports Braretix.Win.Graphics.TrendLog.Events

Namespace Graphics.TrendLog
	Public MustInherit Class ScrollBar
		Implements IDisposable

#Region " Constant(s) "
		Public Const RegionBound As Single = 8.0F
		''' <summary>
		''' Floor, in pixels, for the thumb length computed in UpdateParameters.
		''' </summary>
		Protected Const MinimumLength As Integer = 10
#End Region

#Region " Local Variable(s)"
		Private m_Disposed As Boolean

		Private m_Value As Single							' Value, in pixel, internal use only

		Private m_StartScrollPoint As PointF		' Scroll bar start point
		Private m_BackupValue As Single					' Backup value; i.e. value at m_StartScrollPoint

		Private m_LargeChange As Single					' 10% of the Maximum value

		''' <summary>
		''' Declared WithEvents so m_Owner_PropertyChanged can react to color changes on both the
		''' owner and the axis.
		''' </summary>
		Private WithEvents m_Owner As TrendLogManager
		Private WithEvents m_Axis As AxisInfo
#End Region

#Region " Delegate "
		Public Delegate Sub PropertyChangedEventHandler(ByVal sender As Object, ByVal e As PropertyChangedArgs)
		Public Delegate Sub ScrollEventHandler(ByVal sender As Object, ByVal e As ScrollEventArgs)
		Public Delegate Sub ValueChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region " Event(s) "
		Public Event PropertyChanged As PropertyChangedEventHandler
		Public Event Scroll As ScrollEventHandler
		Public Event ValueChanged As ValueChangedEventHandler
#End Region

#Region " Propertie(s): Component"

#Region " Public Propertie(s)"
		Public Property Name As String
#End Region

#Region " Friend Propertie(s)"
		''' <summary>
		''' Set while the thumb is pressed or hovered. IsDrawing and GetGradientColor read these
		''' flags.
		''' </summary>
		Friend Property SelectedOnMouseDown As Boolean = False
		Friend Property SelectedOnMouseMove As Boolean = False

		Friend Property StartScrollPoint As PointF
			Get
				Return Me.m_StartScrollPoint
			End Get
			Set(value As PointF)
				' Routed through OnPropertyChanging; a reported change makes OnPropertyChanged
				' copy Value into BackupValue.
				Me.OnPropertyChanging(Me.m_StartScrollPoint, value, "StartScrollPoint", Group.None)
			End Set
		End Property

#End Region

#Region " Protected Propertie(s)"
		Protected Property BackupValue() As Single
			Get
				Return Me.m_BackupValue
			End Get

			Set(ByVal value As Single)
				Me.m_BackupValue = value
			End Set
		End Property

#End Region
#End Region

#Region " Properties"
		Public Property Disposed() As Boolean
			Get
				Return Me.m_Disposed
			End Get

			Set(ByVal value As Boolean)
				Me.m_Disposed = value
			End Set
		End Property

#Region " Public Propertie(s)"
		Public Property Owner() As TrendLogManager
			Get
				Return Me.m_Owner
			End Get

			Set(ByVal value As TrendLogManager)
				Me.m_Owner = value
			End Set
		End Property

		Public Property Axis() As AxisInfo
			Get
				Return Me.m_Axis
			End Get

			Set(ByVal value As AxisInfo)
				Me.m_Axis = value
			End Set
		End Property
#End Region
#End Region

	  '--------------------------------------------------------------------------------

#Region " Properties "

#Region " Public Propertie(s): Scrolling"
		Public Property Visible As Boolean = False

		Public Property Value() As Single
			Get
				Return Me.m_Value
			End Get

			Set(ByVal value As Single)
				' Clamps before notifying. With Minimum 0 and Maximum 900, a value of 950 becomes
				' 900 and -5 becomes 0.
				value = Math.Max(Me.Minimum, Math.Min(Me.Maximum, value))
				Me.OnPropertyChanging(Me.m_Value, value, "Value", Group.Drawing)
			End Set
		End Property

		Public Property Maximum() As Single

		Public Property Minimum() As Single

		Public Property LargeChange() As Single
			Get
				Return Me.m_LargeChange
			End Get

			Set(ByVal value As Single)
				Me.m_LargeChange = value
			End Set
		End Property

		Public Property SmallChange() As Single
#End Region

#Region " Protected Propertie(s): Scrolling"
		''' <summary>
		''' Thumb pixels moved per unit of Value, set by UpdateParameters.
		''' </summary>
		Protected Property Ratio() As Single

#End Region

#Region " Friend Propertie(s)"
		Friend Property Length() As Single

		Friend Property Bounds() As RectangleF
#End Region

#Region " Public Propertie(s)"
		''' <summary>
		''' Hit-test area, rebuilt by the subclass Paint and queried by IsVisible.
		''' </summary>
		Public Property Region() As Region = New Region()

		Public Property GradientMouseDownColor() As Color

		Public Property GradientMouseUpColor() As Color
#End Region

#End Region

		''' <summary>
		''' Owner and Axis must be assigned before SetGradientColors, which reads both.
		''' </summary>
		Protected Sub New(owner As TrendLogManager, axis As AxisInfo)

			Me.Owner = owner
			Me.Axis = axis
			Me.SetGradientColors()

			Me.Name = Me.Axis.BaseDisplayName
		End Sub

#Region " Protected Method(s)"
		''' <summary>
		''' Disposes Region only on the first call with disposing True; later calls only set the
		''' flag.
		''' </summary>
		Protected Overridable Sub Dispose(disposing As Boolean)
			If Me.Disposed = False Then
				If disposing Then
					Me.Region.Dispose()
				End If
			End If

			Me.Disposed = True
		End Sub
#End Region

#Region " Public Method(s)"
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
			Me.Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region

#Region " Public Method(s)"
		Public MustOverride Sub Paint(ByVal g As System.Drawing.Graphics)

		Public MustOverride Sub Click(ByVal e As PointF)
		Public MustOverride Sub Move(ByVal e As PointF)

		''' <summary>
		''' Recomputes the range, thumb length and ratio. Call it after the axis length or mapping
		''' changes.
		''' </summary>
		Public Sub UpdateParameters()

			Maximum = Me.GetScrollBarMaximumValue()

			'-- don't show scroll bar if the document fits the screen
			If (Maximum <= 0) Then
				Visible = False
				Exit Sub
			End If

			' The thumb shrinks as Maximum grows. With a target length of 400 and Maximum 900:
			' sqrt(900)/25+1 = 2.2, so Length = 10 + 390/2.2 ≈ 187.3.
			Length = MinimumLength + (((Me.Axis.GetTargetLength()) - MinimumLength) / ((Math.Sqrt(CDbl(Maximum)) / 25) + 1))
			' Maps Value 0..Maximum to a thumb offset of 0..(target − Length). In the example,
			' (400 − 187.3)/900 ≈ 0.236.
			Ratio = (Me.Axis.GetTargetLength() - Length) / Maximum

			Minimum = 0
			' In the example, LargeChange is 90 and SmallChange is 9.
			LargeChange = (Maximum / 10)
			SmallChange = (LargeChange / 10)
			Visible = True

		End Sub

#End Region

		''' <summary>
		''' Extra pixels needed beyond the visible axis. A mapped length of 1300 on a 400-pixel axis
		''' gives 900.
		''' </summary>
		Friend Function GetScrollBarMaximumValue() As Single

			Dim currentLength As Single = Me.Axis.SourceLength

			Return Me.Axis.MappingInfo.SourceToTargetLength(currentLength) - Me.Axis.GetTargetLength()

		End Function

		''' <summary>
		''' A hidden bar is never hit. Otherwise the result depends on the Region built by the last
		''' Paint.
		''' </summary>
		Public Overridable Function IsVisible(ByVal e As PointF) As Boolean
			If Not Me.Visible Then Return False
			Return Me.Region.IsVisible(e)
		End Function

#Region " Protected Method(s)"
		''' <summary>
		''' Returns True and raises PropertyChanged only when Manager.OnPropertyChanging returns
		''' True. The args take the new value before the old one.
		''' </summary>
		Protected Overridable Function OnPropertyChanging(ByVal reference As Object,
																										ByVal value As Object,
																										ByVal name As String,
																										ByVal group As Group) As Boolean

			If Manager.OnPropertyChanging(Me,
																		reference,
																		value,
																		name) Then
				RaiseEvent PropertyChanged(Me,
																	 New PropertyChangedArgs(Me,
																													 value,
																													 reference,
																													 name,
																													 group))
				Return True
			End If

			Return False
		End Function

#End Region

#Region " Private Method(s): Event Handler(s)"

		Private Sub OnPropertyChanged(sender As Object, e As PropertyChangedArgs) Handles Me.PropertyChanged
			Select Case e.PropertyName
				Case "Value"
					RaiseEvent ValueChanged(Me,
																	New EventArgs)

				Case "StartScrollPoint"
					' Records the value at drag start, so Move can add the drag distance to it.
					Me.BackupValue = Me.Value
			End Select
		End Sub

#End Region

#Region " Public Friend Method(s)"
		''' <summary>
		''' With DynamicScrollBarDrawing on, the bar is drawn only while pressed or hovered. A
		''' Length of 1 or less is never drawn.
		''' </summary>
		Public Function IsDrawing() As Boolean
			If Me.Visible Then
				If ((Not Me.Owner.DynamicScrollBarDrawing) _
					OrElse Me.SelectedOnMouseDown _
					OrElse Me.SelectedOnMouseMove) Then
					If (Me.Length > 1) Then
						Return True
					End If
				End If
			End If

			Return False
		End Function

		''' <summary>
		''' IIf evaluates both colors; only the selection flag decides which one is returned.
		''' </summary>
		Friend Function GetGradientColor() As Color
			Return CType(IIf(Me.SelectedOnMouseDown,
											 Me.GradientMouseDownColor,
											 Me.GradientMouseUpColor), Color)
		End Function


#End Region

#Region " Private Method(s)"
		''' <summary>
		''' The pressed color is the owner background. The normal color blends the axis color with
		''' that background.
		''' </summary>
		Private Sub SetGradientColors()

			' Live color
			Me.GradientMouseDownColor = Me.Owner.BackColor

			' Standard color
			Me.GradientMouseUpColor = Manager.GetGradientColor(Me.Axis.Color,
																												 Me.Owner.BackColor)

		End Sub

#End Region

#Region " Overriden Public Method(s)"
		''' <summary>
		''' Yields, for example, "Temp (VerticalScrollBar)".
		''' </summary>
		Public Overrides Function ToString() As String
			Return String.Format("{0} ({1})", Me.Axis.Name, Me.GetType().Name)
		End Function
#End Region

#Region " Private Method(s): Event Handler(s)"
		''' <summary>
		''' One handler serves both the owner and the axis. A "BackColor" or "Color" change rebuilds
		''' both gradient colors.
		''' </summary>
		Private Sub m_Owner_PropertyChanged(sender As Object,
																				e As PropertyChangedArgs) Handles m_Owner.PropertyChanged,
																																					m_Axis.PropertyChanged
			Select Case e.PropertyName
				Case "BackColor",
						 "Color"
					Me.SetGradientColors()
			End Select
		End Sub
	#End Region

  End Class
End Namespace
