' Stand-in for VisualHint SmartPropertyGrid (VisualHint.SmartPropertyGrid.PropertyGrid): a property
' grid that shows and edits the properties of the selected objects through the Windows Forms
' PropertyGrid it holds, with the looks (display text) and feels (in-place editing controls) the
' code registers per property type, and the events the code handles.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace VisualHint.SmartPropertyGrid

    ''' <summary>
    ''' These settings are only stored in this stub and nothing in it reads them, whereas the
    ''' product's grid applies them to its layout and keyboard navigation.
    ''' </summary>
    Public Class PropertyGrid
        Inherits UserControl
        Implements ISupportInitialize

        Public Enum ReadOnlyVisuals
            Disabled
            ReadOnlyFeel
            Always
        End Enum

        Public Enum NavigationKeyModes
            AllKeys
            TabKeyInSubControl
            ValueOnly
        End Enum

        Public Enum TabKeyNavigationModes
            None
            Standard
            EditMode
        End Enum

        Private ReadOnly m_Grid As New System.Windows.Forms.PropertyGrid
        Private ReadOnly m_LookAttachments As New Dictionary(Of Type, Type)
        Private ReadOnly m_Feels As New Dictionary(Of String, PropertyFeel)
        Private ReadOnly m_FeelAttachments As New Dictionary(Of Type, String)
        Private m_SelectedObjects As Object() = New Object() {}
        Private m_HoveredItem As GridItem

        Public Event SelectedObjectChanged As EventHandler
        Public Event PropertySelected As EventHandler(Of PropertySelectedEventArgs)
        Public Event PropertyChanging As EventHandler(Of PropertyChangingEventArgs)
        Public Event ValueValidation As EventHandler(Of ValueValidationEventArgs)
        Public Event MouseEnterProperty As EventHandler(Of SPGMouseEventArgs)
        Public Event MouseLeaveProperty As EventHandler(Of SPGMouseEventArgs)

        ''' <summary>The licence the product checks at run time: the stand-in has none to check.</summary>
        Public Shared Sub ActivateRuntimeLicense()
        End Sub

        Public Sub New()
            m_Grid.Dock = DockStyle.Fill
            m_Grid.ToolbarVisible = True
            Me.Controls.Add(m_Grid)
            AddHandler m_Grid.SelectedGridItemChanged, AddressOf Grid_SelectedGridItemChanged
            AddHandler m_Grid.MouseMove, AddressOf Grid_MouseMove
            AddHandler m_Grid.MouseLeave, AddressOf Grid_MouseLeave
        End Sub

#Region "Settings"

        Public Property CommentsHeight As Integer = 70
        Public Property LazyLoading As Boolean
        Public Property ShowDefaultValues As Boolean
        Public Property ReadOnlyVisual As ReadOnlyVisuals
        Public Property AcceptsReturn As Boolean
        Public Property NavigationKeyMode As NavigationKeyModes
        Public Property TabKeyNavigationMode As TabKeyNavigationModes
        Public Property PropertyVerticalMargin As Integer

        Public Property ToolbarVisibility As Boolean
            Get
                Return m_Grid.ToolbarVisible
            End Get
            Set(value As Boolean)
                m_Grid.ToolbarVisible = value
            End Set
        End Property

        ''' <summary>The Windows Forms grid that draws the rows; in-place controls are added to it.</summary>
        Public ReadOnly Property InternalGrid As Control
            Get
                Return m_Grid
            End Get
        End Property

        Public ReadOnly Property GridBackColor As Color
            Get
                Return m_Grid.ViewBackColor
            End Get
        End Property

        Public ReadOnly Property GridColor As Color
            Get
                Return m_Grid.LineColor
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

#End Region

#Region "Looks and feels"

        Public Sub RegisterLookAttachment(propertyType As Type, lookType As Type)
            m_LookAttachments(propertyType) = lookType
        End Sub

        Public Sub RegisterFeel(name As String, feel As PropertyFeel)
            m_Feels(name) = feel
        End Sub

        Public Sub RegisterFeelAttachment(propertyType As Type, feelName As String)
            m_FeelAttachments(propertyType) = feelName
        End Sub

        Friend Function CreateLook(propertyType As Type) As PropertyLook
            Dim lookType As Type = Nothing
            If propertyType Is Nothing OrElse Not m_LookAttachments.TryGetValue(propertyType, lookType) Then Return Nothing
            Return CType(Activator.CreateInstance(lookType), PropertyLook)
        End Function

        Friend Function GetFeel(propertyType As Type) As PropertyFeel
            Dim name As String = Nothing
            Dim feel As PropertyFeel = Nothing
            If propertyType Is Nothing OrElse Not m_FeelAttachments.TryGetValue(propertyType, name) Then Return Nothing
            m_Feels.TryGetValue(name, feel)
            Return feel
        End Function

#End Region

#Region "Selection"

        Public Property SelectedObject As Object
            Get
                Return If(m_SelectedObjects.Length = 1, m_SelectedObjects(0), Nothing)
            End Get
            Set(value As Object)
                Me.SelectedObjects = If(value Is Nothing, New Object() {}, New Object() {value})
            End Set
        End Property

        Public Property SelectedObjects As Object()
            Get
                Return m_SelectedObjects
            End Get
            Set(value As Object())
                m_SelectedObjects = If(value, New Object() {})
                If m_SelectedObjects.All(Function(o) o Is Nothing) Then
                    m_Grid.SelectedObject = Nothing
                Else
                    m_Grid.SelectedObjects = m_SelectedObjects.Where(Function(o) o IsNot Nothing).Select(Function(o) CObj(New SelectionView(Me, o))).ToArray()
                End If
                RaiseEvent SelectedObjectChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Overrides Sub Refresh()
            m_Grid.Refresh()
            MyBase.Refresh()
        End Sub

        Friend Function MakeEnumerator(item As GridItem) As PropertyEnumerator
            If item Is Nothing OrElse item.PropertyDescriptor Is Nothing Then Return Nothing
            Return New PropertyEnumerator(New [Property](Me, item.Label, item.PropertyDescriptor, Me.OwnersOf(item)))
        End Function

        Private Function OwnersOf(item As GridItem) As Object()
            Dim owners As Object = item.Parent?.Value
            If item.Parent Is Nothing OrElse item.Parent.GridItemType <> GridItemType.Property Then Return m_SelectedObjects
            Return New Object() {owners}
        End Function

        Friend Function OnPropertyChanging(prop As [Property], newValue As Object) As Boolean
            Dim e As New PropertyChangingEventArgs(New PropertyEnumerator(prop), newValue)
            RaiseEvent PropertyChanging(Me, e)
            Return Not e.Cancel
        End Function

        Friend Sub OnValueValidation(prop As [Property], result As PropertyValue.ValueValidationResult, ex As Exception)
            RaiseEvent ValueValidation(Me, New ValueValidationEventArgs(New PropertyEnumerator(prop), result, ex))
        End Sub

        Private Sub Grid_SelectedGridItemChanged(sender As Object, e As SelectedGridItemChangedEventArgs)
            Dim enumerator As PropertyEnumerator = Me.MakeEnumerator(e.NewSelection)
            If enumerator IsNot Nothing Then RaiseEvent PropertySelected(Me, New PropertySelectedEventArgs(enumerator))
        End Sub

        ''' <summary>
        ''' The row entered is taken from the grid's selected item, not from the row under the
        ''' pointer, so in this stub MouseEnterProperty and MouseLeaveProperty follow the selection
        ''' as the mouse moves, unlike the product, where they follow the row under the mouse.
        ''' </summary>
        Private Sub Grid_MouseMove(sender As Object, e As MouseEventArgs)
            Dim item As GridItem = m_Grid.SelectedGridItem
            If item Is m_HoveredItem Then Return
            Grid_MouseLeave(sender, e)
            m_HoveredItem = item
            Dim enumerator As PropertyEnumerator = Me.MakeEnumerator(item)
            If enumerator IsNot Nothing Then RaiseEvent MouseEnterProperty(Me, New SPGMouseEventArgs(enumerator))
        End Sub

        Private Sub Grid_MouseLeave(sender As Object, e As EventArgs)
            If m_HoveredItem Is Nothing Then Return
            Dim enumerator As PropertyEnumerator = Me.MakeEnumerator(m_HoveredItem)
            m_HoveredItem = Nothing
            If enumerator IsNot Nothing Then RaiseEvent MouseLeaveProperty(Me, New SPGMouseEventArgs(enumerator))
        End Sub

#End Region

    End Class

End Namespace
