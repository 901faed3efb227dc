Imports System.ComponentModel
Imports System.Math
Imports Braretix.Logging
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Extensions
Imports Braretix.Win.Graphics.TrendLog.Events
Imports Braretix.Win.Tools

Namespace Graphics.TrendLog
	''' <summary>
	''' AxisInfo représente les propri?t?s et les m?thodes d'un axe du graphique.
	''' </summary>
	Public MustInherit Class AxisInfo
		Implements IDisposable

		Public Const Epsilon As Single = 0.000001
		Public Const MarkLengthLong As Integer = 3
		Public Const MarkLengthShort As Integer = 2
		Public Const AxisZone As Integer = 12
		Public Const VerticalMarkZone As Integer = 48
		Public Const HorizontalMarkZone As Integer = 60

#Region "Variables"
		Private m_BaseDisplayName As String
		Private m_Name As String
		Private m_DisplayName As String
		Private m_MappingInfo As LineMapInfo
		Private m_Color As Color = New Color()
		Private m_LineColor As Color = New Color()
		''' <summary>
		''' R?f?rence vers le contr?le responsable de la construction de l'axe.
		''' </summary>
		Protected m_Owner As TrendLogManager
		Private m_Location As PointF
		Private m_NameLocation As PointF
		Private m_Disposed As Boolean = False
		Private m_Region As Region
		Private m_Font As Font
		Private m_Settings As Axisettings
		Private m_Format As StringFormat = New StringFormat() With {.Alignment = StringAlignment.Far}
		''' <summary>
		''' Liste des s?ries attach?es ? l'axe.
		''' </summary>
		Private WithEvents m_Series As PowerList(Of Series) = New PowerList(Of Series)
		Private m_Pen As Pen
		Private m_Brush As Brush
		Private m_LinePen As Pen
		Private m_LineBrush As Brush
		Private m_SourceStartValue As Single
		Private m_SourceStepValue As Single
		Private m_SourceLength As Single
		Private m_Selected As Boolean
		Private m_MaxVisibleSourceLength As Single
		Private m_ScrollBar As ScrollBar
		''' <summary>
		''' Minimum starts above Maximum, so an axis with no recorded value has an inverted range.
		''' </summary>
		Private m_Maximum As Single = Single.MinValue
		Private m_Minimum As Single = Single.MaxValue
		Private m_SourceZoomLocation As Single
		Private m_TargetZoomLocation As Single
		Private m_TargetZoomLength As Single
		''' <summary>
		''' Certains axes pr?sente un feedback visuel sur les valeurs discr?te (Ex. "ON" ou "OFF"). 
		''' Ceci est d?termin? par certaines propri?t?s de MappingInfo.
		''' </summary>
		Private m_Redo As List(Of LineRegion) = New List(Of LineRegion)
		''' <summary>
		''' Certains axes pr?sente un feedback visuel sur les valeurs discr?te (Ex. "ON" ou "OFF"). 
		''' Ceci est d?termin? par certaines propri?t?s de MappingInfo.
		''' </summary>
		Private m_Undo As List(Of LineRegion) = New List(Of LineRegion)
		Private m_Ratios As List(Of Single) = New List(Of Single)
#End Region

#Region "Variable partag?e"
		''' <summary>
		''' Variable partag?e par toutes les instances de AxisInfo repr?sentant le num?ro d'axe.
		''' </summary>
		Protected Shared Count As Integer = 0
#End Region

		Private m_ID As Integer
		Private m_Thickness As Integer = 1
		''' <summary>
		''' Distance de la position actuelle (SourceLocation de &lt;MappingInfo&gt;) par rapport ? la valeur minimal du graphique (SourceStartValue).
		''' </summary>
		Private m_SourceLocation As Single
		Private m_GroupName As String = String.Empty
		Private m_ValueRangeChanged As Boolean

#Region "Accessors"

		Public Property ValueRangeChanged As Boolean
			Get
				Return m_ValueRangeChanged
			End Get
			Set(value As Boolean)
				m_ValueRangeChanged = value
			End Set
		End Property

		Public Property GroupName As String
			Get
				Return m_GroupName
			End Get
			Set(value As String)
				m_GroupName = value
			End Set
		End Property

		Protected Property SourceLocation As Single
			Get
				Return m_SourceLocation
			End Get
			Set(value As Single)
				m_SourceLocation = value
			End Set
		End Property

		Public Property Thickness As Integer
			Get
				Return m_Thickness
			End Get
			Set(value As Integer)
				' Thickness is kept at 1 or more.
				OnPropertyChanging(m_Thickness, Max(1, value), "Thickness", Group.Drawing)
			End Set
		End Property

		Public Property ScrollbarRegion As Region = New Region()

		Public Property DisplayNameRegion As Region = New Region()

		Public Property ID As Integer
			Get
				Return m_ID
			End Get
			Private Set(value As Integer)
				m_ID = value
			End Set
		End Property

		Public Property Minimum As Single
			Get
				Return m_Minimum
			End Get
			Set(value As Single)
				OnPropertyChanging(m_Minimum, value, "Minimum", Group.Maps)
			End Set
		End Property

		Public Property Maximum As Single
			Get
				Return m_Maximum
			End Get
			Set(value As Single)
				OnPropertyChanging(m_Maximum, value, "Maximum", Group.Maps)
			End Set
		End Property

		Public Property ScrollBar As ScrollBar
			Get
				Return m_ScrollBar
			End Get
			Protected Set(value As ScrollBar)
				OnPropertyChanging(m_ScrollBar, value, "ScrollBar", Group.Axis)
			End Set
		End Property

		Public Property MaxVisibleSourceLength As Single
			Get
				Return m_MaxVisibleSourceLength
			End Get
			Set(value As Single)
				m_MaxVisibleSourceLength = value
			End Set
		End Property

		Public Property [Next] As AxisInfo

		Public Property Selected As Boolean
			Get
				Return m_Selected
			End Get
			Set(value As Boolean)
				m_Selected = value
			End Set
		End Property

		Public Property SourceStartValue As Single
			Get
				Return m_SourceStartValue
			End Get
			Set(value As Single)
				OnPropertyChanging(m_SourceStartValue, value, "SourceStartValue", Group.Maps)
			End Set
		End Property

		Public Property SourceLength As Single
			Get
				Return m_SourceLength
			End Get
			Set(value As Single)
				OnPropertyChanging(m_SourceLength, value, "SourceLength", Group.Maps)
			End Set
		End Property

		Public Property SourceStepValue As Single
			Get
				' The step lives in Settings, so setting it raises no PropertyChanged and
				' m_SourceStepValue stays unused.
				Return Settings.StepValue
			End Get
			Set(value As Single)
				Settings.StepValue = value
			End Set
		End Property

		Public Property Brush As Brush
			Get
				Return m_Brush
			End Get
			Set(value As Brush)
				OnPropertyChanging(m_Brush, value, "Brush", Group.Drawing)
			End Set
		End Property

		Public Property Pen As Pen
			Get
				Return m_Pen
			End Get
			Set(value As Pen)
				OnPropertyChanging(m_Pen, value, "Pen", Group.Drawing)
			End Set
		End Property

		Public Property LineBrush As Brush
			Get
				Return m_LineBrush
			End Get
			Set(value As Brush)
				OnPropertyChanging(m_LineBrush, value, "LineBrush", Group.Drawing)
			End Set
		End Property

		Public Property LinePen As Pen
			Get
				Return m_LinePen
			End Get
			Set(value As Pen)
				OnPropertyChanging(m_LinePen, value, "LinePen", Group.Drawing)
			End Set
		End Property

		Public Property Format As StringFormat
			Get
				Return m_Format
			End Get
			Set(value As StringFormat)
				OnPropertyChanging(m_Format, value, "Format", Group.Drawing)
			End Set
		End Property

		Public Property Owner As TrendLogManager
			Get
				Return m_Owner
			End Get
			Set(value As TrendLogManager)
				m_Owner = value
			End Set
		End Property

		Public ReadOnly Property Series As PowerList(Of Series)
			Get
				Return m_Series
			End Get
		End Property

		Public Property Settings As Axisettings
			Get
				Return m_Settings
			End Get
			Set(value As Axisettings)
				m_Settings = value
			End Set
		End Property

		Public Property AxisRegion As Region = New Region()

		Public Property Font As Font
			Get
				Return m_Font
			End Get
			Set(value As Font)
				m_Font = value
			End Set
		End Property

		Public Property DisplayName As String
			Get
				Return m_DisplayName
			End Get
			Protected Set(value As String)
				OnPropertyChanging(m_DisplayName, value, "DisplayName", Group.Drawing)
			End Set
		End Property

		Public Property BaseDisplayName As String
			Get
				Return m_BaseDisplayName
			End Get
			Set(value As String)
				' DisplayName follows only when the change was accepted.
				If OnPropertyChanging(m_BaseDisplayName, value, "BaseDisplayName", Group.Drawing) Then
					DisplayName = value
				End If
			End Set
		End Property

		Public Property Name As String
			Get
				Return m_Name
			End Get
			Protected Set(value As String)
				m_Name = value
			End Set
		End Property

		Protected Property Region As Region
			Get
				Return m_Region
			End Get
			Set(value As Region)
				OnPropertyChanging(m_Region, value, "Region", Group.Drawing)
			End Set
		End Property

		Public Property MappingInfo As LineMapInfo
			Get
				Return m_MappingInfo
			End Get
			Protected Set(value As LineMapInfo)
				OnPropertyChanging(m_MappingInfo, value, "MappingInfo", Group.Maps)
			End Set
		End Property

		Public Property Color As Color
			Get
				Return m_Color
			End Get
			Set(value As Color)
				OnPropertyChanging(m_Color, value, "Color", Group.Drawing)
			End Set
		End Property

		Public Property LineColor As Color
			Get
				Return m_LineColor
			End Get
			Set(value As Color)
				OnPropertyChanging(m_LineColor, value, "LineColor", Group.Drawing)
			End Set
		End Property

		Public Property Location As PointF
			Get
				Return m_Location
			End Get
			Set(value As PointF)
				m_Location = value
			End Set
		End Property

		Public Property Length As Single

		Public Property NameLocation As PointF
			Get
				Return m_NameLocation
			End Get
			Set(value As PointF)
				m_NameLocation = value
			End Set
		End Property

		Public Property Disposed As Boolean
			Get
				Return m_Disposed
			End Get
			Protected Set(value As Boolean)
				m_Disposed = value
			End Set
		End Property

		Protected Property Tag As Object

#End Region

#Region "Methods"

		''' <summary>
		''' Constructeur d'un axe de type AxisInfo.
		''' </summary>
		''' <param name="owner">R?f?rence vers le contr?le <c>TrendLogManager</c> ou se retrouve l'axe.</param>
		''' <param name="name">Nom de l'axe.</param>
		''' <param name="color">Couleur des points formant les s?ries de l'axe.</param>
		''' <param name="lineColor">Couleur d'arri?re-plan de l'axe.</param>
		''' <param name="font">Police de caract?re utilis?e pour l'affichage des graduations de l'axe.</param>
		Protected Sub New(owner As TrendLogManager, name As String, color As Color, lineColor As Color, font As Font)
			' Owner is set first because the Color and LineColor changes are handled in
			' SeriesPropertyChanged, which creates the pens and brushes and calls Owner.Refresh.
			Me.Owner = owner
			Me.Color = color
			Me.LineColor = lineColor
			Me.Name = name
			Me.DisplayName = name
			Me.BaseDisplayName = name
			Me.Font = font
			' Replacing the Format from the field initializer raises a "Format" change, which
			' disposes the previous StringFormat.
			Me.Format = New StringFormat() With {
				.Alignment = StringAlignment.Center,
				.LineAlignment = StringAlignment.Center
			}
			Me.Settings = New Axisettings(Me)
			' IDs come from a counter shared by all axes and are never reused within the process.
			Me.ID = Count
			Count += 1
			AddHandler Owner.PropertyChanged, AddressOf OnReceivingPropertyChanged
		End Sub

		''' <summary>
		''' Retourne true si la valeur point&#233;e est visible par l'axe (com).
		''' </summary>
		''' <param name="value">Valeur point&#233;e.</param>
		Public Function IsVisible(value As PointF) As Boolean
			If Me.AxisRegion.IsVisible(value) OrElse Me.DisplayNameRegion.IsVisible(value) Then
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Retourne true si une s?rie attach?e ? l'axe affiche des points.
		''' </summary>
		Public Function Visible() As Boolean
			' An axis with no series is not visible.
			For Each serie As Series In Series
				If serie.Visible Then
					Return True
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' Lib?re les ressources Windows associ?es ? l'axe.
		''' </summary>
		''' <param name="disposing">Si la m?thode est appel?e via le Dispose de l'interface IDisposable alors true; si le finaliseur appelle la m?thode alors false.</param>
		''' <remarks>
		''' Cette m?thode est ex?cut?e en m?me temps que le finaliseur et peut aussi ?tre appel?e via l'interface IDisposable.
		''' </remarks>
		Protected Overridable Sub Dispose(disposing As Boolean)
			If Not Me.Disposed Then
				' With disposing False nothing is released; only the flag is set.
				If disposing Then
					'Dispose managed resources.
					RemoveHandlers()
					Tools.Manager.Dispose(Me.Region)
					Tools.Manager.Dispose(Me.Format)
					Tools.Manager.Dispose(Me.Pen)
					Tools.Manager.Dispose(Me.LinePen)
					Tools.Manager.Dispose(Me.Brush)
					Tools.Manager.Dispose(Me.LineBrush)
					Tools.Manager.Dispose(Me.ScrollbarRegion)
					Tools.Manager.Dispose(Me.AxisRegion)
					Tools.Manager.Dispose(Me.DisplayNameRegion)
					Tools.Manager.Dispose(Me.MappingInfo)
					Me.Series.Clear()
					If Me.Format IsNot Nothing Then
						Me.Format.Dispose()
						Me.Format = Nothing
					End If
				End If
			End If
			Me.Disposed = True
		End Sub

		''' <summary>
		''' Lib?re les ressources Windows associ?es ? l'axe.
		''' </summary>
		''' <remarks>
		''' Cette m?thode est ex?cut?e via l'interface IDisposable.
		''' </remarks>
		Public Sub Dispose() Implements IDisposable.Dispose
			Me.Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		''' <summary>
		''' Ajoute des gestionnaires d'?v?nements.
		''' </summary>
		Private Sub AddHandlers()
			AddHandler Me.ScrollBar.Scroll, AddressOf ScrollBarScroll
			AddHandler Me.ScrollBar.ValueChanged, AddressOf ScrollBarValueChanged
		End Sub

		''' <summary>
		''' Retire les gestionnaires d'?v?nements.
		''' </summary>
		Private Sub RemoveHandlers()
			If Me.ScrollBar IsNot Nothing Then
				RemoveHandler Me.ScrollBar.Scroll, AddressOf ScrollBarScroll
				RemoveHandler Me.ScrollBar.ValueChanged, AddressOf ScrollBarValueChanged
			End If
			RemoveHandler Owner.PropertyChanged, AddressOf OnReceivingPropertyChanged
			If Me.MappingInfo IsNot Nothing Then
				RemoveHandler Me.MappingInfo.PropertyChanged, AddressOf OnReceivingPropertyChanged
			End If
		End Sub

		Friend Overridable Sub OnReceivingPropertyChanged(sender As Object, e As PropertyChangedArgs)
			Select Case e.PropertyName
				' When not paused, a location change only repaints: it leaves the Select and
				' reaches Owner.Refresh.
				Case "SourceLocation"
					If Owner.Pause Then
						Return
					End If

				Case "LogPoint"
					If Owner.Pause Then
						Return
					End If
					UpdateDisplayBounds()
					Return

				Case "ItemsCountChanged"
					' Item count changes only move the bounds of horizontal axes.
					If IsVertical Then
						Return
					End If
					UpdateDisplayBounds()
					Return

				' Zoom is the other path that falls through to Owner.Refresh; the cases that end
				' in Return do not repaint.
				Case "ZoomIn", "ZoomOut"
					UpdateScrollbarInfo()
					Owner.OnMenuItemStatusChanged(Me, e)

				Case "AutoRange"
					' This only hides the vertical scroll bar; nothing here shows it again.
					If Owner.AutoRange AndAlso IsVertical Then
						ScrollBar.Visible = False
					End If
					Return
				Case Else
					Return
			End Select

			Owner.Refresh()
		End Sub

		''' <summary>
		''' Ajoute les gestionnaires d'?v?nements sur une nouvelle s?rie ajout?e.
		''' </summary>
		Private Sub Series_Inserted(sender As Object, e As PowerListEventArgs(Of Series)) Handles m_Series.Inserted
			' Each series in the list notifies this axis; removal drops the subscription, so a
			' series is never subscribed twice.
			AddHandler e.Element.PropertyChanged, AddressOf OnReceivingPropertyChanged
		End Sub

		''' <summary>
		''' Retire les gestionnaires d'?v?nements sur une s?rie retir?e.
		''' </summary>
		Private Sub Series_Removed(sender As Object, e As PowerListEventArgs(Of Series)) Handles m_Series.Removed
			RemoveHandler e.Element.PropertyChanged, AddressOf OnReceivingPropertyChanged
		End Sub

		''' <summary>
		''' Retourne BaseDisplayName.
		''' Voir aussi SeriesInfo.GetDisplayName.
		''' </summary>
		Public Overridable Function GetDisplayName(value As Single) As String
			Return Me.BaseDisplayName
		End Function

		Public Overrides Function ToString() As String
			If String.IsNullOrEmpty(Me.Name) Then
				Return MyBase.ToString()
			Else
				' Name followed by the runtime type name in parentheses.
				Return $"{Me.Name} ({TypeName(Me)})"
			End If
		End Function

#End Region

#Region "Events"

		Public Event PropertyChanged(sender As Object, e As PropertyChangedArgs)

		''' <summary>
		''' Valide et applique le changement requis sur une propri?t? de l'axe.
		''' </summary>
		''' <param name="reference">Reference vers ce qui est ? changer.</param>
		''' <param name="value">Valeur du changement.</param>
		''' <param name="name">Nom de la propri?t?.</param>
		''' <param name="group">Groupe de propri?t? correspondant ? la propri?t? ? changer.</param>
		Protected Overridable Function OnPropertyChanging(reference As Object, value As Object, name As String, group As Group) As Boolean
			If Manager.OnPropertyChanging(Me, reference, value, name) Then
				RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name, group))
				Return True
			End If
			Return False
		End Function

		''' <summary>
		''' Effectue l'ultime tache ? la suite d'une modification d'une propri?t? de l'axe.
		''' </summary>
		Protected Overridable Sub SeriesPropertyChanged(sender As Object, e As PropertyChangedArgs) Handles Me.PropertyChanged
			Select Case e.PropertyName
				Case "Color"
					' Setting Brush and Pen raises their own changes, whose case below disposes
					' the objects they replace.
					Me.Brush = New SolidBrush(Me.Color)
					Me.Pen = New Pen(Me.Color, Me.Thickness)
				Case "LineColor"
					Me.LineBrush = New SolidBrush(Me.LineColor)
					Me.LinePen = New Pen(Me.LineColor, 1)

				' Replaced drawing objects are released here, so code that replaces them through
				' these properties must not keep using the old ones.
				Case "Brush", "Pen", "LineBrush", "LinePen", "Format", "Region"
					Manager.Dispose(e.OldPropertyValue)
					Return

				Case "ScrollBar"
					AddHandlers()
					Return
				Case "MappingInfo"
					If e.OldPropertyValue IsNot Nothing Then
						' The old mapping stops notifying this axis and is disposed; the new one
						' is subscribed.
						RemoveHandler DirectCast(e.OldPropertyValue, LineMapInfo).PropertyChanged, AddressOf OnReceivingPropertyChanged
						Manager.Dispose(e.OldPropertyValue)
					End If
					If e.NewPropertyValue IsNot Nothing Then
						AddHandler DirectCast(e.NewPropertyValue, LineMapInfo).PropertyChanged, AddressOf OnReceivingPropertyChanged
					End If
					Return

				Case "Thickness"
					' Relies on Pen existing, which the Color change creates.
					Me.Pen.Width = Me.Thickness

				Case "BaseDisplayName"
					Me.Owner.OnMenuItemStatusChanged(Me, e)

				Case Else
					Return
			End Select

			Me.Owner.Refresh()
		End Sub

#End Region

#Region "Static methods"

		''' <summary>
		''' V?rifie si la valeur est minime pour ?tre concid?r?e comme ?tant nulle.
		''' </summary>
		''' <param name="value">Valeur ? v?rifier.</param>
		Public Shared Function IsNull(value As Single) As Boolean
			' Values within 1E-6 of zero count as zero.
			Return (Math.Abs(value) <= Epsilon)
		End Function

#End Region

#Region "Properties"

		''' <summary>
		''' Recherche ?Count? valeurs correctes ? l'affichage positionn?es dans le plus petit espace entre ?startValue? et ?endValue?. 
		''' Les valeurs retourn?es doivent chevaucher ?startValue? et ?endValue?. 
		''' Il est possible que ce nombre de valeur ne soit pas atteint.
		''' </summary>
		''' <param name="startValue">Valeur de d?part.</param>
		''' <param name="endValue">Valeur de fin.</param>
		''' <param name="count">Nombre de valeurs ? retourner.</param>
		''' <returns>Un tableau contenant des valeurs ? afficher entre startValue et endValue.</returns>
		Friend Overridable Function GetAxisMarkPoints(startValue As Single, endValue As Single, count As Integer) As Single()
			Dim minValue As Single = Min(startValue, endValue)
			Dim maxValue As Single = Max(startValue, endValue)
			' An empty, reversed-after-sorting or near-zero range (width up to 1E-10), or fewer
			' than two requested marks, gives a single mark at the maximum, and StepValue and the
			' format stay as they were.
			If maxValue <= minValue OrElse IsNull((maxValue - minValue) * 10000.0!) OrElse count <= 1 Then
				Return {maxValue}
			End If
			Dim lineNumber As Integer
			' Side effect: this overwrites Settings.StepValue, and UpdateNameFormat below derives
			' Precision and Format from it.
			Settings.StepValue = GetLineDistanceValue(minValue, maxValue, count, lineNumber)
			Dim markPoints As Single() = Nothing

			' Math.Sign throws on NaN, so both bounds must be numbers.
			If Sign(maxValue) = Sign(minValue) Then
				' Toutes les valeurs sont du m?me c?t?.
				markPoints = New Single(lineNumber + 1) {}
				Dim baseValue As Single = GetBaseValue(minValue, Settings.StepValue)
				For i As Integer = 0 To lineNumber
					markPoints(i + 1) = baseValue + i * Settings.StepValue
				Next
				' The base can sit above minValue (40 for 37), so one mark a step below it keeps
				' the range covered.
				markPoints(0) = baseValue - Settings.StepValue
			ElseIf Sign(minValue) = 0 Then
				' La valeur minimum est nulle. Donc la valeur 0 doit ?tre incluse.
				markPoints = New Single(lineNumber + 2) {}
				For i As Integer = 0 To lineNumber + 1
					markPoints(i + 1) = i * Settings.StepValue
				Next
				markPoints(0) = -Settings.StepValue
			ElseIf Sign(maxValue) = 0 Then
				' La valeur maximum est null. Donc la valeur 0 doit ?tre incluse.
				markPoints = New Single(lineNumber + 1) {}
				For i As Integer = 0 To lineNumber + 1
					' Marks run from −lineNumber steps up to one step above 0, with 0 at index
					' lineNumber.
					markPoints(i) = (-(lineNumber - i)) * Settings.StepValue
				Next
			Else
				' Range across 0: marks are whole multiples of the step from the lowest to the
				' highest one inside the range, so 0 is included. Example: −25 to 37 with step 10
				' gives −20, −10, 0, 10, 20, 30.
				Dim min As Integer = CInt(-Truncate(Abs(minValue / Settings.StepValue)))
				Dim max As Integer = CInt(Truncate(Abs(maxValue / Settings.StepValue)))
				lineNumber = max - min
				markPoints = New Single(lineNumber) {}
				Dim index As Integer = 0
				For i As Integer = min To max
					markPoints(index) = i * Settings.StepValue
					index += 1
					If index > lineNumber Then
						Exit For
					End If
				Next
			End If
			UpdateNameFormat()
			Return markPoints
		End Function

		''' <summary>
		''' Retourne la valeur s?parant deux lignes dans l'axe en fonction de la valeur minimum, maximum ainsi que du nombre de points.
		''' </summary>
		''' <param name="minValue">Valeur minimale.</param>
		''' <param name="maxValue">Valeur maximale.</param>
		''' <param name="count">Nombre de points.</param>
		Protected Overridable Function GetLineDistanceValue(minValue As Single, maxValue As Single, count As Integer, ByRef n As Integer) As Single
			' The step is the power of ten nearest to range/count, then doubled while the line
			' count is at least 1.5 × count, and halved once if the count is at most half of
			' count. Example: range 0 to 100, count 5: 100/5 = 20, so the step starts at 10 with n
			' = 10; 10 ≥ 7.5, so n becomes 5 and the step 20. Count must be positive, or the first
			' division is by zero.
			Dim stepValue As Single = CSng(10 ^ Round(Log10((maxValue - minValue) / count)))
			n = CInt(Ceiling(Abs(maxValue - minValue) / stepValue))
			While n >= count * 1.5
				' CInt rounds halves to even, so an odd n halves to an even number (5 gives 2, 7
				' gives 4) and n × step may miss the range by a step; the callers add a mark on
				' each side for this reason.
				n = CInt(n / 2)
				stepValue *= 2
			End While
			If n * 2 <= count Then
				n = CInt(n * 2)
				stepValue /= 2

			End If
			Return stepValue
		End Function

		''' <summary>
		''' Retourne la valeur de base.
		''' </summary>
		''' <param name="minValue">Valeur minimale.</param>
		''' <param name="stepValue">Valeur correspondant ? la distance entre deux lignes successives.</param>
		Protected Function GetBaseValue(minValue As Single, stepValue As Single) As Single
			' Start from the signed power of ten nearest to minValue, then move toward minValue by
			' whole steps without passing it. The result lies within one step of minValue, on
			' either side. Example: minValue 37, step 5: 100 − Truncate(63 / 5) × 5 = 40.
			Dim baseValue As Single = CSng(Sign(minValue) * 10 ^ Round(Log10(Abs(minValue))))
			If stepValue = 0 Then
				Return baseValue
			End If
			If baseValue > minValue Then
				baseValue = CSng(baseValue - Truncate((baseValue - minValue) / stepValue) * stepValue)
			ElseIf baseValue < minValue Then
				baseValue = CSng(baseValue + Truncate((minValue - baseValue) / stepValue) * stepValue)
			End If
			Return baseValue
		End Function

		''' <summary>
		''' Retourne la valeur de StepValue dans la r?f?rence du Control.
		''' </summary>
		Public Function GetTargetStepValue() As Single
			' The screen distance of one step, independent of where the axis starts; its sign
			' follows the direction of the mapping.
			Return MappingInfo.SourceToTarget(Abs(SourceStepValue)) - MappingInfo.SourceToTarget(0)
		End Function

		''' <summary>
		''' Ajuste la valeur du pas selon la distance de r?f?rence entre deux informations de l'axe.
		''' </summary>
		Protected Overridable Sub UpdateSetpValue(reference As Single)
			Dim value As Single = Settings.StepValue
			If Single.IsNaN(value) OrElse Single.IsInfinity(value) Then
				Return
			End If
			Dim targetStepDistance As Single = Abs(MappingInfo.SourceToTarget(Settings.StepValue) - MappingInfo.SourceToTarget(0))
			' A zero distance would make the doubling loop below run forever, so the step is left
			' unchanged.
			If targetStepDistance <= 0 Then
				Return
			End If

			'Determiner la valeur source d'affichage.
			While targetStepDistance >= 3.5 * reference
				targetStepDistance = targetStepDistance / 2.0!
				Settings.StepValue /= 2.0!
			End While
			While targetStepDistance * 1.2 <= reference
				targetStepDistance *= 2.0!
				Settings.StepValue *= 2.0!
			End While
			UpdateNameFormat()
		End Sub

		''' <summary>
		''' Met ? jour le format des graduations.
		''' </summary>
		Protected Overridable Sub UpdateNameFormat()
			Me.Settings.Precision = GetPrecision(Settings.StepValue)
			Me.Settings.Format = $"F{Me.Settings.Precision}"
		End Sub

		Protected Function GetPrecision(value As Single) As Integer
			' CInt(i) is 3: each pass below scales by about 1000 and counts three decimal places.
			Dim i = CSng(Math.Log10(999.9999!))
			If value.Equals(0.0!) Then
				Return 0
			End If
			value = Abs(value)
			Dim time As Integer = 0
			While value <= 0.001!
				value *= 999.9999!
				time += CInt(i)
			End While
			' A value needing two or more scalings (about 1E-6 or less) gets no decimals at all.
			If time >= 6 Then
				Return 0
			End If
			Dim delta As Single = CSng(Abs(Math.Round(value) - value))
			' Count one more decimal while the fractional part is more than 0.001 away from a
			' whole number. Example: 0.25 gives 2, so the format is "F2"; 0.0005 scales to about
			' 0.5 and gives 4.
			While delta > 0.001! AndAlso delta < 0.999!
				time += 1
				delta *= 10
				delta = CSng(Abs(delta - Truncate(delta)))
			End While
			Return time
		End Function

		''' <summary>
		''' Met ? jour le curseur : longueur, position et visibilit?.
		''' </summary>
		''' <remarks>Apr?s la mise ? jour, le curseur devient visible ou invisible.</remarks>
		Public Function UpdateScrollbarInfo() As Boolean
			' Order matters: the parameters update first so that Visible is current for the clamp,
			' and the clamped location is then pushed to the scroll bar. ScrollBar must not be
			' Nothing; the zoom events call this without a check.
			ScrollBar.UpdateParameters()
			AdjustSourceLocation()
			SourceToScrollbar()
			Return ScrollBar.Visible
		End Function

		''' <summary>
		''' La valeur de la localisation source est ajust?e selon les modes online et offline.
		''' </summary>
		Protected Sub AdjustSourceLocation()
			If Me.ScrollBar.Visible OrElse Owner.IsZooming() Then
				AdjustSourceLocationOnline()
			Else
				AdjustSourceLocationOffline()
			End If
		End Sub

		''' <summary>
		''' Obtient la valeur ? l'?cran (tMapInfo) ? partir de la valeur source et du d?but de SourceLocation standard (0).
		''' La valeur retourn?e doit ?touch? par le scroll bar.Maximum et scroll bar.Minimum.
		''' </summary>
		Protected Overridable Function GetScrollbarValueFromSourceValue(value As Single) As Single
			' This and GetSourceValueFromScrollbarValue must stay inverses of each other: one maps
			' source to target length after removing the start and adding the zoom location, the
			' other undoes both.
			Return CSng(MappingInfo.SourceToTargetLength(value - Me.SourceStartValue + GetZoomLocation()))
		End Function

		''' <summary>
		''' Obtient la valeur source ? partir de la valeur ? l'?cran (tMapInfo) du scroll bar.
		''' </summary>
		Protected Overridable Function GetSourceValueFromScrollbarValue(value As Single) As Single
			Return CSng(MappingInfo.TargetToSourceLength(value) + Me.SourceStartValue - GetZoomLocation())
		End Function

		''' <summary>
		''' Retourne le StartValue dans la reference du Control.
		''' </summary>
		Protected Function GetTargetValueFromScrollbarValue(value As Single) As Single
			Return MappingInfo.SourceToTarget(SourceStartValue) + value
		End Function

		''' <summary>
		''' Retourne la valeur de la location source d'un axe en ajustant la valeur selon le SourceStartValue et le SourceStepValue (online seulement).
		''' </summary>
		Protected Function AdjustSourceLocationOnline() As Boolean
			If Not Me.ScrollBar.Visible Then
				' Si le ScrollBar n'est pas visible, rien ? faire.
				Return False
			End If
			Dim value As Single = MappingInfo.SourceLocation
			If value < SourceStartValue - GetZoomLocation() Then
				MappingInfo.SourceLocation = SourceStartValue - GetZoomLocation()
				Return True
			ElseIf value > SourceStartValue - GetZoomLocation() + MappingInfo.TargetToSourceLength(Me.ScrollBar.GetScrollBarMaximumValue()) Then
				MappingInfo.SourceLocation = SourceStartValue - GetZoomLocation() + MappingInfo.TargetToSourceLength(Me.ScrollBar.GetScrollBarMaximumValue())
				Return True
			End If
			Return False
		End Function

		Protected Overridable Function AdjustSourceLocationOffline() As Boolean
			Return False
		End Function

		''' <summary>
		''' Effectue les ajustements n?cessaires apr?s toutes modifications concernant le ScrollBar.
		''' </summary>
		Private Sub SetScrollbarSettings()
			If Me.ScrollBar Is Nothing Then
				Return
			End If
			Me.ScrollBar.UpdateParameters()
			If Not Me.ScrollBar.Visible Then
				' Rien ? faire car le ScrollBar n'est pas visible.
				Return
			End If
			' Ajustement des propri?t?s du ScrollBar ? afficher selon les param?tres de l'axe.
			SourceToScrollbar()
		End Sub

		''' <summary>
		''' Retourne true si la longueur source du BufferLenght est plus grande que la longueur cible de l'axe (matcher la longueur d'un axe).
		''' </summary>
		Public Function IsScrollbarVisible() As Boolean
			' Equal lengths also count as needing the scroll bar.
			Return MappingInfo.SourceToTargetLength(Me.SourceLength) >= GetTargetLength()
		End Function

		Private Sub ScrollBarScroll(sender As Object, e As ScrollEventArgs)
			' Scrolling only updates the axis; the owner hears of the move through AxisMoved on
			' ValueChanged alone.
			ScrollBarValueChanged()
		End Sub

		Private Sub ScrollBarValueChanged(sender As Object, e As EventArgs)
			ScrollBarValueChanged()
			Owner.AxisMoved(Me)
		End Sub

		''' <summary>
		''' Met ? jour le ScrollBar (visibility, valeur...) en accord avec les mises ? jour de MappingInfo.
		''' </summary>
		Public Sub UpdateScrollbar()
			If Me.ScrollBar Is Nothing Then
				Return
			End If
			UpdateScrollbarInfo()
		End Sub

		''' <summary>
		''' Obtient le texte repr?sentant la valeur num?rique selon une certaine pr?cision.
		''' </summary>
		''' <param name="value">Valeur num?rique ? formater.</param>
		''' <param name="precision">Pr?cision ? utiliser.</param>
		''' <param name="defaultFormat">Format ? utiliser selon la pr?cision.</param>
		Public Shared Function GetFormatedValue(value As Single, precision As Single, defaultFormat As String) As String
			If precision > 0 Then
				Dim absoluteValue As Single = Abs(value)
				' Scientific notation only when the magnitude is above 1,000,000 and also above
				' 10^(precision + 1). Example: precision 2, 2,500,000 gives "2.50e+6". Precision
				' is put into the format text as is, so it has to be a whole number.
				If absoluteValue > 10 ^ (precision + 1) AndAlso absoluteValue > 1000000 Then
					Return value.ToString($"0.{New String("0"c, CInt(precision))}e+0")
				Else
					Return value.ToString($"F{precision}")
				End If
			Else
				Return GetFormatedValue(value, defaultFormat)
			End If
		End Function

		''' <summary>
		''' Obtient le texte repr?sentant la valeur num?rique selon sa valeur absolue.
		''' </summary>
		''' <param name="value">Valeur num?rique ? formater.</param>
		''' <param name="defaultFormat">Format ? utiliser selon la pr?cision.</param>
		Public Shared Function GetFormatedValue(value As Single, defaultFormat As String) As String
			Dim valeurAbsolue As Single = Abs(value)
			' Magnitudes above 1,000,000 always use three decimals in scientific form, for example
			' −2,500,000 gives "−2.500e+6"; other values use defaultFormat.
			If valeurAbsolue > 1000000 Then
				Return value.ToString($"0.{New String("0"c, 3)}e+0")
			Else
				Return value.ToString(defaultFormat)
			End If
		End Function

		Public MustOverride ReadOnly Property IsVertical As Boolean

		Public MustOverride Sub Paint(g As System.Drawing.Graphics)

		Public MustOverride Sub UpdateAxis(size As SizeF)

		Public MustOverride Function GetAxispace(startingValue As Single, count As Integer, minLength As Single) As Single

		Public MustOverride Function GetValueName(value As Single) As String()

		Public MustOverride Function GetValueFullName(value As Single) As String

		Public MustOverride Function GetValueName(value As Single, precision As Integer) As String

		Public MustOverride Sub PaintAxisName(g As System.Drawing.Graphics)

		Public MustOverride Function GetBaseValue() As Single

		Public MustOverride Function GetPointsNumber(value As Single) As Integer

		Friend MustOverride Function GetTargetLength() As Single

		Protected MustOverride Function GetZoomLocation() As Single

		Protected MustOverride Function GetZoomAddedLength() As Single

		Protected MustOverride Sub ScrollBarValueChanged()

		Public MustOverride Sub Scroll(key As Keys)

		Protected MustOverride Sub SourceToScrollbar()

		Public MustOverride Sub ScrollbarToSource()

		Public MustOverride Sub UpdateDisplayBounds()

		''' <summary>
		''' Ajuste les informations min?male et maximale d'un axe 
		''' en fonction de la nouvelle uniti?e de la composante.
		''' </summary>
		Public MustOverride Sub UpdateBounds(e As LogPoint)

		''' <summary>
		''' D?place le RectAngle affichant le texte d?crivant l'axe (ainsi que sa r?gion associ?e).
		''' </summary>
		Public MustOverride Sub AdjustDisplayLocation()

		Protected MustOverride Function GetScrollStepValue() As Single

#End Region

	End Class
End Namespace
