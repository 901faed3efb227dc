' Describes one row in the editor tree. The base class holds the owner, the parent row and the
' bound property, and works out which container the row's controls go into: the owner's master
' panel at the top level, or the parent row's ChildrenContainer when nested.
' SimplePropertyEditorInfo creates a single editor control as soon as it is built. Because of
' that, the owner's creator and the target container must be ready before any row is created.
' Height queries return what a row takes up: the visible height includes the bottom margin, and
' the preferred height does not.
Imports Braretix.Shared.Properties

''' <summary>
''' Contains information about an editor bound to a given property.
''' </summary>
Public MustInherit Class PropertyEditorInfo
    Implements IDisposable
    Private m_Owner As MultiplePropertyEditor
    Private m_ParentEditorInfo As ComplexPropertyEditorInfo
    Private m_BoundProperty As ObjectProperty
    Protected Sub New(owner As MultiplePropertyEditor, parentEditorInfo As ComplexPropertyEditorInfo, boundProperty As ObjectProperty)
        m_Owner = owner
        m_BoundProperty = boundProperty
        m_ParentEditorInfo = parentEditorInfo
    End Sub
    ''' <summary>
    ''' The <see cref="MultiplePropertyEditor">MultiplePropertyEditor</see> owning this editor info.
    ''' </summary>
    Public ReadOnly Property Owner As MultiplePropertyEditor
        Get
            Return m_Owner
        End Get
    End Property
    ''' <summary>
    ''' The parent of this editor info. This is an editor info for a parent property.
    ''' </summary>
    Public ReadOnly Property ParentEditorInfo As ComplexPropertyEditorInfo
        Get
            Return m_ParentEditorInfo
        End Get
    End Property
    Public ReadOnly Property BoundProperty As ObjectProperty
        Get
            Return m_BoundProperty
        End Get
    End Property
    ''' <summary>
    ''' The control serving as a container for this editor's child controls.  This container will be the 
    ''' control container within the <see cref="ComplexPropertyEditorInfo">ComplexPropertyEditorInfo</see>
    ''' of the parent editor (if any).
    ''' </summary>
    Public ReadOnly Property ParentControlContainer As Control
        Get
            If ParentEditorInfo Is Nothing Then
                ' The master panel is read as it stands, so top-level rows need
                ' CreateMasterFlowLayoutPanel to have run first.
                Return Owner.MasterFlowLayoutPanel
            Else
                Return ParentEditorInfo.ChildrenContainer
            End If
        End Get
    End Property
    Public MustOverride Overloads Sub ChangeEditorDisplayMode(mode As PropertyEditorDisplayMode)
    ''' <summary>
    ''' The base row owns no controls, so there is nothing here to release.
    ''' </summary>
    Public Overridable Overloads Sub Dispose() Implements IDisposable.Dispose

    End Sub
    Public MustOverride Overloads Sub UpdateControlSize()
    Public MustOverride Function GetVisibleHeight() As Integer
    Public MustOverride Function GetPreferredHeight() As Integer
End Class

''' <summary>
''' Contains the information about a <see cref="PropertyEditor">PropertyEditor</see> for a simple 
''' property editor.
''' </summary>
Public Class SimplePropertyEditorInfo
    Inherits PropertyEditorInfo
    Private m_PropertyEditor As PropertyEditor
    Public Sub New(owner As MultiplePropertyEditor, parentEditorInfo As ComplexPropertyEditorInfo, boundProperty As ObjectProperty)
        MyBase.New(owner, parentEditorInfo, boundProperty)

        CreateEditor()
    End Sub
    ''' <summary>
    ''' The editor bound to the <see cref="PropertyEditorInfo.BoundProperty">BoundProperty</see>.
    ''' </summary>
    Public Property PropertyEditor As PropertyEditor
        Get
            Return m_PropertyEditor
        End Get
        Set(value As PropertyEditor)
            m_PropertyEditor = value
        End Set
    End Property
    Public Overrides Sub ChangeEditorDisplayMode(mode As PropertyEditorDisplayMode)
        If PropertyEditor IsNot Nothing Then PropertyEditor.DisplayMode = mode
    End Sub
    Public Overloads Overrides Sub Dispose()
        If PropertyEditor IsNot Nothing Then PropertyEditor.Dispose()
    End Sub
    Public Overloads Overrides Sub UpdateControlSize()
        If PropertyEditor IsNot Nothing Then Me.PropertyEditor.Width = ParentControlContainer.Width
    End Sub
    Private Sub CreateEditor()
        ' The owner's creator is tried first. If it returns Nothing, including when its
        ' EditorCreating handler cancels, the default creator is used, so a row still gets an
        ' editor.
        If Owner.PropertyEditorCreator IsNot Nothing Then
            PropertyEditor = Owner.PropertyEditorCreator.CreatePropertyEditor(BoundProperty)
        End If

        If (PropertyEditor Is Nothing) Then
            PropertyEditor = DefaultPropertyEditorCreator.CreatePropertyEditor(BoundProperty)
        End If
        If PropertyEditor IsNot Nothing Then

            ' A property named Speed shows as "Speed:". The owner may replace this name later when
            ' its single-property override applies.
            PropertyEditor.PropertyName = BoundProperty.DisplayName & ":"
            PropertyEditor.Margin = New Padding(0, 0, 0, 3)

            ' The 3-pixel bottom margin set above is counted again in GetVisibleHeight.
            Me.PropertyEditor.Width = ParentControlContainer.Width

            ParentControlContainer.Controls.Add(PropertyEditor)

            ' The binding is set last, after the editor is named, sized and placed in its
            ' container.
            PropertyEditor.BoundProperty = BoundProperty
        End If
    End Sub
    Private Function IsRangeVisible() As Boolean
        If TypeOf BoundProperty Is ILimitedValue Then
            Dim limitedValue = CType(BoundProperty, ILimitedValue)
            If limitedValue.MinimumValue > Single.MinValue AndAlso limitedValue.MaximumValue < Single.MaxValue Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    Public Overloads Overrides Function GetVisibleHeight() As Integer
        If PropertyEditor Is Nothing Then
            Return 0
        End If
        ' For example, an editor 23 pixels high takes 23 + 3 = 26 pixels in the owner's sum.
        Return PropertyEditor.Height + PropertyEditor.Margin.Bottom
    End Function
    Public Overloads Overrides Function GetPreferredHeight() As Integer
        If PropertyEditor Is Nothing Then
            Return 0
        End If
        Return PropertyEditor.Height
    End Function
    End Class
