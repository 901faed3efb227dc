' Shows a drop-down list of named colors and paints each entry itself as a small swatch,
' optionally followed by the name. ColorInfo pairs a name with a Color and is the item type that
' all the picker's members cast to. AddColor and RemoveColor keep names unique, comparing them
' without regard to case. The SelectedItem, SelectedText and SelectedValue overloads read and set
' the selection through ColorInfo. OnDrawItem renders each row because the constructor turns on
' fixed-height owner drawing.
Imports System.ComponentModel

Namespace UIPlatforms.Common


    Public Class ColorInfo
        Public Property Name As String
        Public Property Color As Color

        Public Sub New(ByVal name As String, ByVal color As Color)
            Me.Name = name
            Me.Color = color
        End Sub
    End Class

    Public Class ColorPicker
        Inherits System.Windows.Forms.ComboBox

        ''' <summary>
        ''' OnDrawItem reads this on every paint, but the setter does not ask for a repaint.
        ''' </summary>
        Private m_DisplayColorName As Boolean = True

        <DefaultValue(True)> _
        <Description("Indicates whether to display the color name beside the color box.")> _
        <Category("Braretix")> _
        Public Property DisplayColorName As Boolean
            Get
                Return m_DisplayColorName
            End Get
            Set(ByVal value As Boolean)
                m_DisplayColorName = value
            End Set
        End Property

        Public Overloads Property SelectedItem As ColorInfo
            Get
                ' Casts the base selection, so a selected item that is not a ColorInfo throws;
                ' with no selection this returns Nothing.
                Return CType(MyBase.SelectedItem, ColorInfo)
            End Get
            Set(ByVal Value As ColorInfo)
                MyBase.SelectedItem = Value
            End Set
        End Property

        Public Overloads Property SelectedText As String
            Get
                If SelectedIndex >= 0 Then
                    Return SelectedItem.Name
                Else
                    Return String.Empty
                End If
            End Get
            Set(ByVal Value As String)
                ' Selects the first item whose name matches without regard to case; if none
                ' matches, the selection is left as it was.
                For i As Integer = 0 To Items.Count - 1
                    If String.Equals(CType(Items(i), ColorInfo).Name, Value, StringComparison.InvariantCultureIgnoreCase) Then
                        SelectedIndex = i
                        Exit Property
                    End If
                Next
            End Set
        End Property

        Public Overloads Property SelectedValue As Color
            Get
                If SelectedIndex >= 0 Then
                    Return SelectedItem.Color
                Else
                    ' Nothing here becomes the default Color structure, Color.Empty.
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As Color)
                For i As Integer = 0 To Items.Count - 1
                    ' Color's = operator also compares known-color and name state, so Color.Red
                    ' does not match Color.FromArgb(255, 0, 0); with no match the selection stays
                    ' unchanged.
                    If CType(Items(i), ColorInfo).Color = Value Then
                        SelectedIndex = i
                        Exit Property
                    End If
                Next

            End Set
        End Property

        ''' <summary>
        ''' Hidden from the designer and its serialization, so entries have to be added at run time
        ''' through AddColor.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property Items As System.Windows.Forms.ComboBox.ObjectCollection
            Get
                Return MyBase.Items
            End Get
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overloads Property DrawMode As System.Windows.Forms.DrawMode
            Get
                Return MyBase.DrawMode
            End Get
            Set(ByVal Value As System.Windows.Forms.DrawMode)
                MyBase.DrawMode = Value
            End Set
        End Property


        Public Sub New()
            MyBase.New()
            ' DropDownList allows no free typing, and OwnerDrawFixed makes the base class call
            ' OnDrawItem for each row.
            Me.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        End Sub

        Public Sub AddColor(ByVal name As String, ByVal color As Color)
            Me.AddColor(New ColorInfo(name, color))
        End Sub

        Public Sub AddColor(ByVal color As ColorInfo)
            ' The add is skipped when an existing item has the same name without regard to case,
            ' even if its color differs; adding "red" after "Red" does nothing.
            For Each item As Object In Me.Items
                If TypeOf item Is ColorInfo AndAlso String.Equals(color.Name, CType(item, ColorInfo).Name, StringComparison.InvariantCultureIgnoreCase) Then
                    Exit Sub
                End If
            Next
            Me.Items.Add(color)
        End Sub

        Public Sub RemoveColor(ByVal name As String)
            Dim pickerItem As ColorInfo = Nothing

            ' Only the first matching item is removed, and it is removed after the loop so the
            ' collection is not changed while it is being enumerated.
            For Each item As Object In Me.Items
                If TypeOf item Is ColorInfo AndAlso String.Equals(name, CType(item, ColorInfo).Name, StringComparison.InvariantCultureIgnoreCase) Then
                    pickerItem = CType(item, ColorInfo)
                    Exit For
                End If
            Next

            If pickerItem IsNot Nothing Then Me.Items.Remove(pickerItem)
        End Sub

        Public Sub RemoveColor(ByVal color As ColorInfo)
            RemoveColor(color.Name)
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
            MyBase.OnDrawItem(e)

            ' Index is -1 when there is no item to paint, and then nothing is drawn.
            If e.Index >= 0 Then
                Dim item As ColorInfo = CType(Me.Items(e.Index), ColorInfo)
                e.DrawBackground()

                ' The swatch sits 1 px inside the row and is 18 px wide; a 16 px row gives an 18 x
                ' 13 swatch, and the outline drawn later adds one pixel on the right and bottom.
                Dim rectColor As Rectangle
                rectColor = New Rectangle
                rectColor.X = e.Bounds.X + 1
                rectColor.Y = e.Bounds.Y + 1
                rectColor.Width = 18
                rectColor.Height = e.Bounds.Height - 3

                Using b As Brush = New SolidBrush(item.Color)
                    e.Graphics.FillRectangle(b, rectColor)
                End Using

                e.Graphics.DrawRectangle(System.Drawing.SystemPens.WindowText, rectColor)

                If Me.DisplayColorName Then
                    Dim textBrush As Brush
                    If (e.State And DrawItemState.Selected) <> 0 Then
                        textBrush = SystemBrushes.HighlightText
                    Else
                        textBrush = SystemBrushes.WindowText
                    End If

                    ' The text starts 2 px right of the swatch and is centred vertically; a 16 px
                    ' row with a 13 px font puts it at Y + 1.5, because / yields a Double.
                    e.Graphics.DrawString(item.Name, Me.Font, textBrush, _
                                          rectColor.X + rectColor.Width + 2, _
                                          e.Bounds.Y + (e.Bounds.Height - Me.Font.Height) / 2)

                    ' The focus rectangle is drawn only inside the DisplayColorName branch, so
                    ' with names hidden no focus cue is painted.
                    If (e.State And DrawItemState.NoFocusRect) = 0 Then
                        e.DrawFocusRectangle()
                    End If
                End If
            End If

        End Sub


    End Class


End Namespace
