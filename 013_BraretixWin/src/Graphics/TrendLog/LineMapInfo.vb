Imports Braretix.Win.Graphics.TrendLog.Events

Namespace Graphics.TrendLog

    ''' <summary>
    ''' Represents a linear function that converts from <see cref="SourceLocation">SourceLocation</see> / <see cref="SourceLength">SourceLength</see> 
    ''' units into <see cref="TargetLocation">TargetLocation</see> / <see cref="TargetLength">TargetLength</see> units and back.  To
    ''' simplify visualization, consider the source units being pixels and the target units being percentage.
    ''' </summary>
    ''' <remarks>Location is used to relate one point of each axis in a mapping function.  The location property 
    ''' should indicate what source and target unit should be assigned the "0" value.  If needed, this behaviour
    ''' can be modified by overriding the <see cref="SourceToTarget">SourceToTarget</see> and <see cref="TargetToSource">TargetToSource</see>
    ''' functions.  Additionally, 
    ''' <b>the name of this class's members should invariably 
    ''' refer to the source direction, not the mapping direction.</b>
    ''' Therefore, if source and target axes are viewed from top left corner to bottom right, <see cref="SourceLength">SourceLength</see> > 0 
    ''' and <see cref="TargetLength">TargetLength</see> > 0.  If they are viewed from bottom right to top left, then <see cref="SourceLength">SourceLength</see> < 0 
    ''' and <see cref="TargetLength">TargetLength</see> > 0.  Therefore, the length of the mapping function
    ''' varies, but the angle of the slope depends only on the target length.
    ''' </remarks>
    Public Class LineMapInfo
        Implements IDisposable

        ''' <summary>
        ''' The handler arguments carry the new value, the previous value, the property name and a
        ''' Group.
        ''' </summary>
        Public Delegate Sub PropertyChangedEventHandler(ByVal sender As Object, ByVal e As PropertyChangedArgs)

        ''' <summary>
        ''' The ratio of to zoom in and out
        ''' </summary>
        ''' <remarks></remarks>
        Public Const ZoomRatio As Single = 0.1

        ''' <summary>
        ''' Indicates if the mapping element has been disposed.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Disposed As Boolean = False

        ''' <summary>
        ''' The target length
        ''' </summary>
        ''' <remarks></remarks>
        Private m_TargetLength As Single

        ''' <summary>
        ''' The source length
        ''' </summary>
        ''' <remarks></remarks>
        Private m_SourceLength As Single

        ''' <summary>
        ''' The source max value from minimum to maximun, with multi-axes the SourceLocation should be change during scrolling.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_SourceLocation As Single

        ''' <summary>
        ''' The reverse bound
        ''' </summary>
        ''' <remarks></remarks>
        Private m_ReverseBound As Single

        ''' <summary>
        ''' The <see cref="Reversed">Reversed</see> property encapsulates the idea that the slope of 
        ''' the mapping function is affected by the diection of mapping, despite the target length always being
        ''' a positive value.   
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Reversed As Boolean

        ''' <summary>
        ''' The Is Vertical
        ''' </summary>
        ''' <remarks></remarks>
        Private m_IsVertical As Boolean

        ''' <summary>
        ''' Gets or sets a value indicating the rapport between its <see cref="SourceLength">SourceLength</see> and its
        ''' <see cref="TargetLength">TargetLength</see>.  This value is always computed from ratio of 
        ''' <see cref="SourceLength">SourceLength</see> over <see cref="TargetLength">TargetLength</see> 
        ''' and is always positive, even in been reverse.  The value however should be considered carefully
        ''' by descendent classes to give a meaningful value when the rario computation is different from 
        ''' a 1 to n correspondance.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_RatioToTarget As Single = 1.0

        ''' <summary>
        ''' Gets or sets the reference <see cref="AxisInfo">axis</see> that owns this info.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property AxisOwner As AxisInfo

        ''' <summary>
        ''' The indicates if the value is reversed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Reversed() As Boolean
            Get
                Return m_Reversed
            End Get
            Set(ByVal value As Boolean)
                m_Reversed = value
            End Set
        End Property

        ''' <summary>
        ''' The reverse bound is the distance from the reverse to the starting point of the Target min/max bound.
        ''' <seealso cref="TargetLocation">TargetLocation</seealso> 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ReverseBound() As Single
            Get
                Return m_ReverseBound
            End Get
            Set(ByVal value As Single)
                m_ReverseBound = value
            End Set
        End Property

        ''' <summary>
        ''' Gets a value indicating if this instance as been disposed.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Disposed() As Boolean
            Get
                Return m_Disposed
            End Get
            Protected Set(ByVal value As Boolean)
                m_Disposed = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating the starting location of the bound in the target unit.  This parameter
        ''' is irelevant if the mapping function is reversed.
        ''' </summary>
        ''' <remarks>This parameter is used when reverted to detect where the mapping function should stop with
        ''' <see cref="ReverseBound">ReverseBound</see>.</remarks>
        Public Property TargetLocation() As Single

        ''' <summary>
        ''' Gets or sets a value indicating the max length of the axis bound in the target unit.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property TargetLength() As Single
            Get
                Return m_TargetLength
            End Get
            Set(ByVal value As Single)
                ' This setter never writes m_TargetLength itself. It hands the current and new
                ' values to OnPropertyChanging under the name "TargetLength", and
                ' OnReceivingPropertyChanged matches that exact string to recompute the ratio.
                OnPropertyChanging(m_TargetLength, value, "TargetLength", Group.Maps)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating the location of the mapping function in the source unit.  Offten
        ''' reffered as the min visible offset
        ''' </summary>
        ''' <remarks></remarks>
        Public Property SourceLocation() As Single
            Get
                Return m_SourceLocation
            End Get
            Set(ByVal value As Single)
                ' Same pattern as TargetLength: listeners match on the name "SourceLocation", and
                ' the field is not assigned in this setter.
                OnPropertyChanging(m_SourceLocation, value, "SourceLocation", Group.Maps)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating the max length of the axis bound in the source unit. This
        ''' action <b>will trigger the <see cref="ZoomMapInfo">ZoomMapInfo</see></b> rebuild.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property SourceLength() As Single
            Get
                Return m_SourceLength
            End Get
            Set(ByVal value As Single)
                ' When accepted, the name "SourceLength" triggers UpdateRatio through
                ' OnReceivingPropertyChanged.
                OnPropertyChanging(m_SourceLength, value, "SourceLength", Group.Maps)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating the rapport between its <see cref="SourceLength">SourceLength</see> and its
        ''' <see cref="TargetLength">TargetLength</see>.  This value is always computed from ratio of 
        ''' <see cref="SourceLength">SourceLength</see> over <see cref="TargetLength">TargetLength</see> 
        ''' and is always positive, even in been reverse.  The value however should be considered carefully
        ''' by descendent classes to give a meaningful value when the rario computation is different from 
        ''' a 1 to n correspondance.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property RatioToTarget() As Single
            Get
                Return m_RatioToTarget
            End Get
            Set(ByVal value As Single)
                ' This goes through OnPropertyChanging like the other mapped values, but no case
                ' in OnReceivingPropertyChanged reacts to "RatioToTarget".
                OnPropertyChanging(m_RatioToTarget, value, "RatioToTarget", Group.Maps)
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a manager that owns this info.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Owner() As TrendLogManager

        ''' <summary>
        ''' Gets or sets a value indicating if this element is vertical.  If so, the value range from from top down from the maximum value
        ''' of the source.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsVertical() As Boolean
            Get
                Return m_IsVertical
            End Get
            Set(ByVal value As Boolean)
                m_IsVertical = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the name of this instance.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Name() As String

#Region "Events"

        ''' <summary>
        ''' Occurs when the value or the property of a property has changed.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event PropertyChanged As PropertyChangedEventHandler

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a new instance
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <param name="sourceLocation"></param>
        ''' <param name="sourceLength"></param>
        ''' <param name="targetLocation"></param>
        ''' <param name="targetLength"></param>
        ''' <param name="isVertical"></param>
        ''' <param name="name"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal owner As TrendLogManager, ByVal sourceLocation As Single, ByVal sourceLength As Single, ByVal targetLocation As Single, _
                       ByVal targetLength As Single, ByVal isVertical As Boolean, ByVal name As String)

            ' A zero or negative target length returns before anything is set. The instance then
            ' has no name, no owner and no subscription, and keeps its defaults: locations 0,
            ' lengths 0, RatioToTarget 1 and Reversed False.
            If targetLength <= 0 Then
                Exit Sub
            End If

            Me.Name = name

            Me.Owner = owner

            ' Each assignment goes through the notifying setters rather than the fields.
            Me.TargetLocation = targetLocation
            Me.SourceLocation = sourceLocation
            Me.TargetLength = targetLength
            Me.SourceLength = sourceLength
            Me.IsVertical = isVertical

            ' Vertical maps start reversed because screen Y grows downward. Callers that want a
            ' non-reversed vertical map reset this after construction, as PlanMapInfo does.
            Reversed = IsVertical

            ' The ratio is computed here explicitly, once both lengths have been assigned.
            UpdateRatio()

            'If need more information
            'Define interested information here, operation is available
            If owner IsNot Nothing Then
                ' The subscription lets "TargetBounds" changes from the manager resize the target
                ' side. Dispose removes this handler; until then the manager holds a reference to
                ' this instance and keeps updating it.
                AddHandler owner.PropertyChanged, AddressOf OnReceivingPropertyChanged
            End If
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Determines if a general property is beeing changed and, if so, trigger the OnPropertyChanged
        ''' event.  If the value is modified by a validating event, the new value is reflected in the Value 
        ''' property.
        ''' </summary>
        ''' <param name="reference"></param>
        ''' <param name="value"></param>
        ''' <param name="name"></param>
        ''' <param name="group"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String,
                                                          ByVal group As [Group]) As Boolean
            ' PropertyChanged is raised only when Tools.Manager.OnPropertyChanging accepts the
            ' change, and the Boolean result reports whether that happened.
            If Tools.Manager.OnPropertyChanging(Me, reference, value, name) Then
                'Trigger event
                RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name, group))
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Gets the target value related to the Source.Value  Converts a value from source to target coordonates.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the source vector to the target coordinate.</returns>
        ''' <remarks></remarks>
        Public Overridable Function SourceToTarget(ByVal value As Single) As Single
            ' Start at TargetLocation and add the source offset divided by source units per target
            ' unit. Example: SourceLocation 100, RatioToTarget 2, TargetLocation 10 and value 300
            ' give 10 + 200 / 2 = 110.
            Dim newValue As Single = TargetLocation + (value - SourceLocation) / RatioToTarget

            ' When reversed, the result is measured back from ReverseBound, so with ReverseBound
            ' 200 the 110 above becomes 90. IIf evaluates both branches and returns Object, which
            ' is converted back to Single.
            Return IIf(Reversed, ReverseBound - newValue, newValue)
        End Function

        ''' <summary>
        ''' Gets the source value related to the Target.Value. Converts a value from target to source coordinates.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the target vector to the source coordonate.</returns>
        ''' <remarks></remarks>
        Public Overridable Function TargetToSource(ByVal value As Single) As Single
            ' This is the exact inverse of SourceToTarget: undo the reversal first, then scale.
            ' With the numbers above, 90 reversed gives 110, and 100 + (110 - 10) * 2 = 300.
            Return SourceLocation + ((IIf(Reversed, ReverseBound - value, value) - TargetLocation) * RatioToTarget)
        End Function

        ''' <summary>
        ''' Update the ration
        ''' </summary>
        Private Sub UpdateRatio()
            ' Nonpositive lengths leave the previous ratio in place. Because of this, a ratio set
            ' here always comes from two positive lengths and is never zero.
            If TargetLength <= 0 Then
                Exit Sub
            End If

            If SourceLength <= 0 Then
                Exit Sub
            End If

            ' The ratio is source units per target unit: SourceLength 400 over TargetLength 200
            ' gives 2.
            RatioToTarget = SourceLength / TargetLength
        End Sub

        ''' <summary>
        ''' Updates the target mapping informations.  This Target Bounds is related to the owner
        ''' scale mode.  
        ''' </summary>
        ''' <param name="controlSize">The control input size</param>
        ''' <param name="targetRectangle">The destination rectangle to compute targetbounds from</param>
        ''' <remarks></remarks>
        Protected Overridable Sub UpdateTargetBounds(ByVal controlSize As Size, ByVal targetRectangle As RectangleF)
            ' Vertical targets start at 0, so only the length is updated and ReverseBound follows
            ' the height. When Reversed, this makes SourceLocation map to the bottom edge.
            ' Horizontal targets take both origin and width from the rectangle.
            If IsVertical Then
                ''The vertical target bounds in our case start at [0,0]
                TargetLength = targetRectangle.Height
                ReverseBound = targetRectangle.Height
            Else
                TargetLength = targetRectangle.Width
                TargetLocation = targetRectangle.X
            End If
        End Sub

        ''' <summary>
        ''' Receive any property changed from other sources.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Friend Overridable Sub OnReceivingPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs) Handles Me.PropertyChanged
            ' This handler receives both the manager's events and this instance's own
            ' PropertyChanged, so property names from either source arrive here.
            Select Case e.PropertyName
                Case "TargetBounds"
                    If Not Owner Is Nothing Then
                        ' Both width and height must be positive; an empty target area keeps the
                        ' previous bounds.
                        If Math.Min(Owner.TargetBounds.Width, Owner.TargetBounds.Height) > 0 Then
                            UpdateTargetBounds(Owner.Control.Size, Owner.TargetBounds)
                        End If
                    End If
                ' No action is taken here; SourceLocation is read directly at each conversion.
                Case "SourceLocation"
                    'Listen to Axis SourceLocation changed by MapInfo.SourceLocation
                Case "TargetLength", "SourceLength"
                    UpdateRatio()
            End Select
        End Sub

        ''' <summary>
        ''' Converts the source lenght to the target length.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The computed value</returns>
        ''' <remarks></remarks>
        Public Overridable Function SourceToTargetLength(ByVal value As Single) As Single
            ' Lengths ignore location and reversal and are always non-negative: 50 source units at
            ' ratio 2 give 25.
            Return System.Math.Abs(value / RatioToTarget)
        End Function

        ''' <summary>
        ''' Converts the target length to the source length.  This code has been moved in a shared procedure
        ''' to reduce code duplication in the relevant calling objects.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The computed value oricale to source.  Scale and source launce value.</returns>
        ''' <remarks></remarks>
        Public Overridable Function TargetToSourceLength(ByVal value As Single) As Single
            ' Inverse of SourceToTargetLength: 25 target units at ratio 2 give 50.
            Return System.Math.Abs(value * RatioToTarget)
        End Function

        ''' <summary>
        ''' Disposes the current instance
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The handler is removed only on an explicit Dispose. Disposed is set on every call,
            ' so a second call does nothing further.
            If Not Disposed Then
                If disposing Then
                    If Not Owner Is Nothing Then
                        RemoveHandler Owner.PropertyChanged, AddressOf OnReceivingPropertyChanged
                    End If
                End If
            End If

            Disposed = True
        End Sub

        ''' <summary>
        ''' Disposes the current instance.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' The Zoom Out
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ZoomOut()
            Dim original = SourceLength
            ' The length grows by L * 0.1 / 0.9 so that a following ZoomIn, which removes 10
            ' percent, restores it exactly. Example: 90 grows by 10 to 100, and ZoomIn on 100
            ' removes 10, giving 90 again.
            Dim space As Single = SourceLength * ZoomRatio / (1.0 - ZoomRatio)
            SourceLength += space
            If IsVertical Then
                ' A vertical zoom keeps the centre fixed by moving the start back by half the
                ' added length. A horizontal zoom re-anchors the view to the axis range instead.
                SourceLocation -= space * 0.5
            Else
                AdjustDisplayLocation()
            End If
            ' Reports the new and previous SourceLength under the name "ZoomOut".
            ' OnReceivingPropertyChanged has no case for this name.
            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, SourceLength, original, "ZoomOut", Group.Maps))
        End Sub

        ''' <summary>
        ''' The Zoom In
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ZoomIn()
            Dim original = SourceLength
            ' Removes 10 percent of the current length; ZoomOut reverses exactly this step.
            Dim space As Single = SourceLength * ZoomRatio
            SourceLength -= space
            If IsVertical Then
                ' Moves the start forward by half the removed length so the centre stays in place.
                SourceLocation += space * 0.5
            Else
                AdjustDisplayLocation()
            End If
            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, SourceLength, original, "ZoomIn", Group.Maps))
        End Sub

        ''' <summary>
        ''' Adjust display location for horizontal
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub AdjustDisplayLocation()
            ' AxisOwner and Owner must both be set; an instance built without an owner fails here.
            ' The method returns early while Minimum is still Single.MaxValue or Maximum is still
            ' Single.MinValue, so no location is derived from those extremes.
            If AxisOwner.Minimum.Equals(Single.MaxValue) Then
                Exit Sub
            End If
            If AxisOwner.Maximum.Equals(Single.MinValue) Then
                Exit Sub
            End If
            ' When series start at the left, the view start is pinned to the axis minimum only
            ' when the view runs past the maximum. Example: with Minimum 0, Maximum 100 and
            ' SourceLength 50, SourceLocation 5 stays, while SourceLocation 60 becomes 0.
            If Owner.StartSeriesAtLeft Then
                Dim location As Single = SourceLocation
                'The location of the chart is between the min and max values of the axis, no need to adjust the scroll
                If location > AxisOwner.Minimum AndAlso location + SourceLength > AxisOwner.Maximum Then
                    SourceLocation = AxisOwner.Minimum
                ElseIf location < AxisOwner.Minimum Then
                    'Zoom out, to adjust scroll of axis
                    If SourceLocation + SourceLength < AxisOwner.Maximum Then
                        ' A start before the minimum is pulled up to it only while the right edge
                        ' is still short of the maximum. Once the view spans the whole range, the
                        ' start is left where it is.
                        SourceLocation = AxisOwner.Minimum 'for some small values, the value should float point
                    End If
                End If
            Else
                ' When series do not start at the left, the view end is pinned to the axis maximum
                ' instead.
                Dim location As Single = SourceLocation + SourceLength
                'The location of the chart is between the min and max values of the axis, no need to adjust the scroll
                'Why would we adjust scroll as right aligned if we are zooming in?   
                If location > AxisOwner.Maximum Then
                    ' Example: with Maximum 100 and SourceLength 60, a view ending at 110 moves
                    ' its start to 40.
                    SourceLocation = AxisOwner.Maximum - SourceLength
                ElseIf location < AxisOwner.Maximum AndAlso SourceLocation < AxisOwner.Minimum Then
                    ' A view that starts before the minimum and ends before the maximum is also
                    ' right-aligned, so its end meets the maximum.
                    SourceLocation = AxisOwner.Maximum - SourceLength
                End If
            End If
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0} ({1})", Me.Name, Me.GetType.Name)
        End Function

#End Region
    End Class

    ''' <summary>
    ''' Represents a portion of a line mapping.  The line region will be mapped to <see cref="LineMapInfo.TargetLength">TargetLength</see>.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class LineRegion

        ''' <summary>
        ''' The stating location
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Location As Single

        ''' <summary>
        ''' The length
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Length As Single

        ''' <summary>
        ''' Gets or sets the starting location
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Location() As Single
            Get
                Return m_Location
            End Get
            Set(ByVal value As Single)
                m_Location = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the length
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Length() As Single
            Get
                Return m_Length
            End Get
            Set(ByVal value As Single)
                m_Length = value
            End Set
        End Property

        ''' <summary>
        ''' Creates a new  instance
        ''' </summary>
        ''' <param name="location"></param>
        ''' <param name="length"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal location As Single, ByVal length As Single)
            Me.Location = location
            Me.Length = length
        End Sub

    End Class

    ''' <summary>
    ''' Chains two mappings: this instance maps its source units into the surface's source units,
    ''' and the surface map of the same orientation maps those to screen units. Owner and
    ''' Owner.MappingInfo must be set.
    ''' </summary>
    Public Class LineZoomMapInfo
        Inherits LineMapInfo

        ''' <summary>
        ''' Returns the associate <see cref="LineMapInfo">LineMapInfo</see>, related to the current
        ''' <see cref="IsVertical">IsVertical</see> vlue.  This method is usefull
        ''' when a LineMapInfo fucntion is viewing a mapped value and maust convert it 
        ''' so it can more efficiently and directly with the Surface mapping function.  
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property SurfaceMapingInfo() As LineMapInfo
            Get
                ' The surface map is looked up on every call, so replacing the manager's surface
                ' maps takes effect without rebuilding this instance.
                Return If(IsVertical, Owner.MappingInfo.VerticalMapInfo, _
                                      Owner.MappingInfo.HorizontalMapInfo)
            End Get

        End Property

#Region "Constructor"

        ''' <summary>
        ''' Creates a new instance
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <param name="sourceLocation"></param>
        ''' <param name="sourceLength"></param>
        ''' <param name="targetLocation"></param>
        ''' <param name="targetLength"></param>
        ''' <param name="isVertical"></param>
        ''' <param name="name"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal owner As TrendLogManager, ByVal sourceLocation As Single, ByVal sourceLength As Single, ByVal targetLocation As Single, _
                       ByVal targetLength As Single, ByVal isVertical As Boolean, ByVal name As String)

            MyBase.New(owner, sourceLocation, sourceLength, targetLocation, targetLength, isVertical, name)
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Gets the target value related to the Source.Value  Converts a value from source to target coordonates.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the source vector to the target coordinate.</returns>
        ''' <remarks></remarks>
        Public Overrides Function SourceToTarget(ByVal value As Single) As Single
            ' Calculates target value. 
            ' Coords reversed
            ' Uses X axis viewing orientation and transforms the zoom rect to coords necessary
            ' to display the rect correctly.

            Return SurfaceMapingInfo.SourceToTarget(MyBase.SourceToTarget(value))
        End Function

        ''' <summary>
        ''' Gets the source value related to the Target.Value. Converts a value from target to source coordinates.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The convertion of the target vector to the source coordonate.</returns>
        ''' <remarks></remarks>
        Public Overrides Function TargetToSource(ByVal value As Single) As Single
            ' The order is the reverse of SourceToTarget: the surface mapping is undone first,
            ' then this one.
            Return MyBase.TargetToSource(SurfaceMapingInfo.TargetToSource(value))
        End Function

        ''' <summary>
        ''' Disposes the current instance
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Converts the source lenght to the target length.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The computed value</returns>
        ''' <remarks></remarks>
        Public Overrides Function SourceToTargetLength(ByVal value As Single) As Single
            ' Both ratios apply in sequence: ratio 2 here and 4 on the surface turn 40 units into
            ' 20, then 5.
            Return SurfaceMapingInfo.SourceToTargetLength(MyBase.SourceToTargetLength(value))
        End Function

        ''' <summary>
        ''' Converts the target length to the source length.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>The computed value</returns>
        ''' <remarks></remarks>
        Public Overrides Function TargetToSourceLength(ByVal value As Single) As Single
            Return MyBase.TargetToSourceLength(SurfaceMapingInfo.TargetToSourceLength(value))
        End Function

        Public Overrides Function ToString() As String
            ' Unlike the base class, the name is not included.
            Return String.Format("{0}", Me.GetType.Name)
        End Function

#End Region

    End Class
End Namespace
