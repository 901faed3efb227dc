' Holds the editor's drawing colors, one per Colors enum value, each with a matching solid brush
' and pen, and hands out extra brushes and pens cached by arbitrary color. Setting a color through
' the Color property, or changing the zoom, rebuilds the affected brush and pen and disposes the
' previous ones. Returned drawing objects therefore belong to this manager and must not be
' disposed or kept across such changes. Defaults come from DefaultColor, and a Percent change on
' the attached GlobalManager triggers a full rebuild; Dispose releases every brush and pen and
' detaches from that manager.
Imports NLog
Imports System.Drawing
Imports System.ComponentModel
Imports Braretix.Gpl.Graphics.Utils
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model
Imports System.Drawing.Drawing2D
Imports Braretix.Gpl.Graphics.Edit.Enums


Namespace Edit.Colors
    Public Class ColorManager : Implements IDisposable

        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Edit)

        ''' <summary>
        ''' Alpha values from 0 (transparent) to 255 (opaque), applied to several default colors.
        ''' </summary>
        Private Const MouseSelectColorTransparence As Integer = 20
        Private Const ShapeSelectColorTransparence As Integer = 100
        Private Const ShapeSelectMasterColorTransparence As Integer = 200
        Private Const LinkBackColorTransparence As Integer = 200
        Private Const ThumbnailTransparence As Integer = 30
        Private Const ShadowTransparence As Integer = 100

        Private m_BrushList As BrushDictionary = New BrushDictionary
        Private m_PenList As PenDictionary = New PenDictionary


        ''' <summary>
        ''' Returns the built-in color for each slot. LinkBack, CreatingLink, ShapeBord, LinkSelect
        ''' and PortFieldBack first ask CustomizablePropertyManager under a key name and use the
        ''' given color as a fallback, and any slot not listed falls to black.
        ''' </summary>
        Default Public ReadOnly Property DefaultColor(ByVal index As Enums.Colors) As Color
            Get
                Select Case index
                    Case Enums.Colors.GridBack
                        Return System.Drawing.Color.White
                    Case Enums.Colors.GridFore
                        Return System.Drawing.Color.LightGray

                    Case Enums.Colors.LinkBack
                        Return CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "LinkBack", System.Drawing.Color.FromArgb(LinkBackColorTransparence, System.Drawing.Color.LightBlue)), Color)
                    Case Enums.Colors.LinkBorde
                        Return System.Drawing.Color.Gray
                    Case Enums.Colors.MouseSelect
                        ' Black at alpha 20; UpdateColor draws its outline at five times that
                        ' alpha.
                        Return System.Drawing.Color.FromArgb(MouseSelectColorTransparence, System.Drawing.Color.Black.R, System.Drawing.Color.Black.G, System.Drawing.Color.Black.B)
                    Case Enums.Colors.CreatingLink
                        Return CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "LinkBack", System.Drawing.Color.FromArgb(255, 200, 200, 200)), Color)

                    Case Enums.Colors.PortBack
                        Return System.Drawing.Color.DodgerBlue
                    Case Enums.Colors.PortBackRunTime
                        Return System.Drawing.Color.Red

                    Case Enums.Colors.ShapeBack
                        Return System.Drawing.Color.DodgerBlue
                    Case Enums.Colors.ShapeBord
                        Return CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "ShapeBord", System.Drawing.Color.Black), Color)
                    Case Enums.Colors.ShapeFieldBack
                        Return System.Drawing.Color.White
                    Case Enums.Colors.ShapeFore
                        Return System.Drawing.Color.Black
                    Case Enums.Colors.ShapeSelect, Enums.Colors.ShapeHandle
                        Return System.Drawing.Color.FromArgb(ShapeSelectColorTransparence, System.Drawing.Color.Black)

                    Case Enums.Colors.LinkSelect
                        Return CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "LinkSelect", System.Drawing.Color.FromArgb(LinkBackColorTransparence, System.Drawing.Color.Pink)), Color)

                    Case Enums.Colors.ShapeSelectMaster
                        Return System.Drawing.Color.FromArgb(ShapeSelectMasterColorTransparence, System.Drawing.Color.Red)

                    Case Enums.Colors.PortFieldBack
                        Return CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "PortBack", System.Drawing.Color.FromArgb(LinkBackColorTransparence, System.Drawing.Color.FromArgb(130, 126, 211))), Color)
                    Case Enums.Colors.PortFieldBorde
                        Return System.Drawing.Color.Blue

                    Case Enums.Colors.ThumbnailBack
                        Return System.Drawing.Color.White
                    Case Enums.Colors.ThumbnailFore
                        Return System.Drawing.Color.FromArgb(ThumbnailTransparence, 255, 128, 0)
                    Case Enums.Colors.ThumbnailForeBorde
                        Return System.Drawing.Color.FromArgb(70, 255, 128, 0)

                    Case Enums.Colors.BrokenLink
                        Return System.Drawing.Color.White

                    Case Enums.Colors.Text
                        Return System.Drawing.Color.Black

                    Case Enums.Colors.Shadow
                        Return System.Drawing.Color.FromArgb(ShadowTransparence, System.Drawing.Color.Black)

                    Case Enums.Colors.OutOfPage
                        Return System.Drawing.Color.FromArgb(255, 145, 145, 145)


                    Case Else
                        Return System.Drawing.Color.Black
                End Select

            End Get
        End Property

        ''' <summary>
        ''' Setting a slot rebuilds its brush and pen at once. ShapeSelect also overwrites
        ''' ShapeHandle and ThumbnailFore also overwrites ThumbnailForeBorde, so when set through
        ''' here those dependent slots follow the last value given to their source.
        ''' </summary>
        Public Property Color(ByVal index As Enums.Colors) As Color
            Get
                Return Me.m_Colors(index)
            End Get
            Set(ByVal Value As Color)
                Me.m_Colors(index) = Value
                Me.UpdateColor(index)

                ' Check Shape select and Shape handle are identical
                Select Case index
                    Case Enums.Colors.ShapeSelect
                        Me.m_Colors(Enums.Colors.ShapeHandle) = Value
                        Me.UpdateColor(Enums.Colors.ShapeHandle)

                    Case Enums.Colors.ThumbnailFore
                        Me.m_Colors(Enums.Colors.ThumbnailForeBorde) = Value
                        Me.UpdateColor(Enums.Colors.ThumbnailForeBorde)
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Returns the shared brush of the slot; it is disposed and replaced whenever that slot's
        ''' color or the zoom is updated.
        ''' </summary>
        Public ReadOnly Property Brush(ByVal index As Enums.Colors) As System.Drawing.Brush
            Get
                Return Me.m_Brushs(index)
            End Get
        End Property

        ''' <summary>
        ''' Returns a cached brush for any color, created on first request and kept until Dispose.
        ''' </summary>
        Public ReadOnly Property Brush(ByVal index As Color) As System.Drawing.Brush
            Get
                Return Me.AddNewBrush(index)
            End Get
        End Property

        ''' <summary>
        ''' Pen for any color, cached like the brush overload. Its width is the base border size at
        ''' the moment it was first created and is not changed by later zoom updates.
        ''' </summary>
        Public ReadOnly Property Pen(ByVal index As Color) As System.Drawing.Pen
            Get
                Return Me.AddNewPen(index)
            End Get
        End Property

        Public ReadOnly Property Pen(ByVal index As Enums.Colors) As System.Drawing.Pen
            Get
                Return Me.m_Pens(index)
            End Get
        End Property

        ''' <summary>
        ''' The three arrays are sized by the number of enum names and indexed by enum value, which
        ''' requires the Colors values to run contiguously from zero. Each default goes through the
        ''' Color setter so every slot gets its brush and pen. Because the setter also copies into
        ''' dependent slots, the final ShapeHandle and ThumbnailForeBorde values depend on where
        ''' they fall in the enum order.
        ''' </summary>
        Sub New(ByVal value As GlobalManager)
            MyBase.New()
            Me.m_GlobalManager = value

            Dim Count As Integer

            Count = System.Enum.GetNames(GetType(Enums.Colors)).Length

            ReDim Me.m_Colors(Count - 1)
            ReDim Me.m_Brushs(Count - 1)
            ReDim Me.m_Pens(Count - 1)

            Dim CurrentColors As Enums.Colors

            For Each CurrentColors In System.Enum.GetValues(GetType(Enums.Colors))
                Me.Color(CurrentColors) = Me.DefaultColor(CurrentColors)
            Next
        End Sub

        ''' <summary>
        ''' Must run after m_Colors holds the new value. The old brush and pen are disposed first so
        ''' that replacing them does not leak GDI objects.
        ''' </summary>
        Private Sub UpdateColor(ByVal index As Enums.Colors)
            ' First, dispose concerned brush and pen    
            Me.Dispose(index)

            ' Add the new brush and pen.
            Me.m_Brushs(index) = New SolidBrush(Me.m_Colors(index))

            ' The MouseSelect outline is more opaque than its fill: alpha times five, capped at
            ' 255. The default alpha 20 gives a pen alpha of 100, and any alpha from 51 up gives
            ' 255.
            If index = Enums.Colors.MouseSelect Then
                Dim Value As Integer = Math.Min(255, Me.m_Colors(index).A * 5)
                Me.m_Pens(index) = New System.Drawing.Pen(System.Drawing.Color.FromArgb(Value, Me.m_Colors(index).R, Me.m_Colors(index).G, Me.m_Colors(index).B), Me.GetBorderSize(index))
            Else
                Me.m_Pens(index) = New System.Drawing.Pen(Me.m_Colors(index), Me.GetBorderSize(index))
            End If

            ' GridFore pens are dotted; together with the fixed width of 1 from GetBorderSize this
            ' keeps grid lines thin.
            Select Case index
                Case Enums.Colors.GridFore
                    Me.m_Pens(index).DashStyle = DashStyle.Dot
                    Exit Select
            End Select
        End Sub

        ''' <summary>
        ''' Builds a fresh manager with defaults for the given GlobalManager, then copies this
        ''' manager's colors and rebuilds brushes and pens, so the two managers share no drawing
        ''' objects.
        ''' </summary>
        Public Function Clone(ByVal manager As GlobalManager, ByVal zoom As Single) As ColorManager
            Clone = New ColorManager(manager)
            Clone.SetColors(zoom, Me.m_Colors)
        End Function

        ''' <summary>
        ''' The colors array is read by enum value and must hold an entry for every slot. FromArgb
        ''' rebuilds each color from its ARGB value, so a named color such as Color.Red becomes an
        ''' unnamed color with the same components.
        ''' </summary>
        Protected Sub SetColors(ByVal zoom As Single, ByVal colors As Color())
            Dim index As Enums.Colors
            Dim Current As Color

            For Each index In System.Enum.GetValues(GetType(Enums.Colors))
                Current = colors(index)

                Me.m_Colors(index) = System.Drawing.Color.FromArgb(Current.A, Current)
            Next

            Me.UpdateProperties(zoom)
        End Sub

        ''' <summary>
        ''' Releases the slot's brush and pen but leaves the array entries in place; UpdateColor
        ''' overwrites them right after.
        ''' </summary>
        Private Sub Dispose(ByVal index As Enums.Colors)
            If Me.m_Brushs IsNot Nothing AndAlso Me.m_Brushs(index) IsNot Nothing Then
                Me.m_Brushs(index).Dispose()
            End If

            If Me.m_Pens IsNot Nothing AndAlso Me.m_Pens(index) IsNot Nothing Then
                Me.m_Pens(index).Dispose()
            End If
        End Sub

        ''' <summary>
        ''' The zoom is converted to Integer (rounded), halved with integer division, then increased
        ''' by one; at zoom 1 this gives 1 \ 2 + 1 = 1.
        ''' </summary>
        Private Function BaseBorderSize() As Integer
            Return (CType(Me.m_Zoom, Integer) \ 2) + 1
        End Function

        ''' <summary>
        ''' Starts from the base size and widens link slots by twice the zoom, selection slots by
        ''' once the zoom and ThumbnailForeBorde by one, while GridFore is fixed at 1. At zoom 1 a
        ''' LinkSelect pen is 1 + 2 = 3 wide and a ShapeSelect pen is 2, and the result is never
        ''' below 1.
        ''' </summary>
        Public Function GetBorderSize(ByVal index As Enums.Colors) As Integer
            Dim sz As Integer

            sz = BaseBorderSize()

            Select Case index
                Case Enums.Colors.LinkBack, Enums.Colors.LinkSelect, Enums.Colors.CreatingLink
                    sz += (2 * Me.m_Zoom)

                Case Enums.Colors.ShapeSelect, Enums.Colors.ShapeSelectMaster
                    sz += (1 * Me.m_Zoom)

                Case Enums.Colors.ThumbnailForeBorde
                    sz += 1

                Case Enums.Colors.GridFore
                    sz = 1
            End Select

            ' --- Size must not be lower than 1
            sz = CType(IIf(sz >= 1, sz, 1), Integer)
            Return sz
        End Function

        ''' <summary>
        ''' Releases the slot brushes and pens, then every cached brush and pen. Clearing the
        ''' WithEvents field also detaches the Percent handler from the GlobalManager.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            Dim index As Enums.Colors
            For Each index In System.Enum.GetValues(GetType(Enums.Colors))
                Me.Dispose(index)
            Next
            Me.m_BrushList.Dispose()
            Me.m_PenList.Dispose()
            Me.m_GlobalManager = Nothing
        End Sub

        ''' <summary>
        ''' Stores the zoom read by GetBorderSize and copies two slots directly in m_Colors without
        ''' going through the setter. It then rebuilds the brush and pen of every slot.
        ''' </summary>
        Public Sub UpdateProperties(ByVal zoom As Single)
            Me.m_Zoom = CType(IIf(True, 1.0, zoom), Single)

            ' Sometime shape.select's color is not set
            Me.m_Colors(5) = Me.m_Colors(2)
            Me.m_Colors(6) = Me.m_Colors(3)

            For Each color As Enums.Colors In System.Enum.GetValues(GetType(Enums.Colors))
                UpdateColor(color)
            Next
        End Sub

        ''' <summary>
        ''' Color equality in System.Drawing also compares whether a color is named, so Color.Red
        ''' and FromArgb(255, 255, 0, 0) get separate cached brushes.
        ''' </summary>
        Private Function AddNewBrush(ByVal index As Color) As System.Drawing.Brush

            If Not Me.m_BrushList.ContainsKey(index) Then
                Me.m_BrushList.Add(index, New SolidBrush(index))
            End If
            Return Me.m_BrushList.Item(index)
        End Function

        Private Function AddNewPen(ByVal index As Color) As System.Drawing.Pen
            If Not Me.m_PenList.ContainsKey(index) Then
                Me.m_PenList.Add(index, New System.Drawing.Pen(index, Me.BaseBorderSize()))
            End If
            Return Me.m_PenList.Item(index)
        End Function

        ''' <summary>
        ''' Only a Percent change is handled; its new value is converted to Single and passed as the
        ''' zoom, rebuilding every slot's brush and pen.
        ''' </summary>
        Private Sub m_MouseAgent_PropertyChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.Model.PropertyChangedEventArgs) Handles m_GlobalManager.PropertyChanged
            Select Case e.PropertyName
                Case "Percent"
                    Me.UpdateProperties(CSng(e.NewValue))

            End Select
        End Sub

#Region "Fields"

        ''' <summary>
        ''' Parallel arrays indexed by Colors value, holding the current color of each slot and the
        ''' brush and pen UpdateColor builds from it.
        ''' </summary>
        Private m_Colors As Drawing.Color()
        Private m_Brushs As Drawing.Brush()
        Private m_Pens As Drawing.Pen()
        Private m_Zoom As Single = 1

        ''' <summary>
        ''' Declared WithEvents so the Percent handler is attached while this field refers to a
        ''' GlobalManager.
        ''' </summary>
        Private WithEvents m_GlobalManager As GlobalManager

#End Region
    End Class
End Namespace
