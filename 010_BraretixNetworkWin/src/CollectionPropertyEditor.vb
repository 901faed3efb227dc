' Shows a list-valued property as a vertical stack of rows: one row per list element that exposes
' object properties, and in each row an editor for each of that element's browsable properties.
' LoadPropertyValue discards the previous stack through DisposeItemsLayout and rebuilds it from
' the list's current contents. It uses PropertyEditorCreator, or a GeneralPropertyEditorCreator
' when that is unset. The container control is the active control, and its child editors decide
' IsInError.
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win.UIGeneration

''' <summary>
''' Edits a manageable collection property: one row of editors for each element of the list, one
''' editor for each browsable property of the element.
''' </summary>
Public Class CollectionPropertyEditor
    Inherits PropertyEditor

    Private m_ItemsLayout As FlowLayoutPanel
    Private m_PropertyEditorCreator As IProperyEditorCreator

    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property IsInError() As Boolean
        Get
            ' A hidden editor never reports an error; otherwise any child editor in error puts
            ' this one in error.
            If Not ProgrammerVisible Then Return False
            Return ObjectBindingHelper.IsChildInError(MyBase.ControlContainer)
        End Get
    End Property

    ''' <summary>
    ''' Creates the editors of the elements' properties; Nothing uses a GeneralPropertyEditorCreator.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> _
    Public Property PropertyEditorCreator() As IProperyEditorCreator
        Get
            Return m_PropertyEditorCreator
        End Get
        Set(ByVal value As IProperyEditorCreator)
            m_PropertyEditorCreator = value
        End Set
    End Property

    Public Overrides Function GetActiveControl() As Control
        Return MyBase.ControlContainer
    End Function

    ''' <summary>
    ''' Rebuilds the rows from the elements the list holds now.
    ''' </summary>
    Protected Overrides Sub LoadPropertyValue()
        If BoundProperty Is Nothing Then Return

        ' Old rows and their editors are disposed first, so a reload never stacks new rows under
        ' stale ones.
        DisposeItemsLayout()

        m_ItemsLayout = New FlowLayoutPanel()
        m_ItemsLayout.FlowDirection = FlowDirection.TopDown
        m_ItemsLayout.WrapContents = False
        m_ItemsLayout.AutoSize = True
        m_ItemsLayout.Padding = New Padding(0)
        ControlContainer.Controls.Add(m_ItemsLayout)

        Dim creator As IProperyEditorCreator = Me.PropertyEditorCreator
        If creator Is Nothing Then creator = New GeneralPropertyEditorCreator

        Dim items As IList = TryCast(BoundProperty.Value, IList)
        ' When the value is not a list, the newly added items panel stays empty and the method
        ' ends here.
        If items Is Nothing Then Return

        For Each item As Object In items
            Dim container As IObjectPropertyContainer = TryCast(item, IObjectPropertyContainer)
            ' Elements that do not expose object properties get no row.
            If container Is Nothing Then Continue For

            Dim row As New FlowLayoutPanel()
            row.FlowDirection = FlowDirection.LeftToRight
            row.WrapContents = False
            row.AutoSize = True
            row.Margin = New Padding(0)

            For Each prop As ObjectProperty In container.Properties
                ' Only an explicit Browsable(False) hides a property.
                Dim attrib As System.ComponentModel.BrowsableAttribute = prop.GetAttribute(GetType(System.ComponentModel.BrowsableAttribute), True)
                If (attrib IsNot Nothing) AndAlso (Not attrib.Browsable) Then Continue For

                Dim editor As PropertyEditor = creator.CreatePropertyEditor(prop)
                ' A property the creator has no editor for is left out of the row.
                If editor Is Nothing Then Continue For

                editor.BoundProperty = prop
                editor.AutoResizePropertyNameInContainer = False
                ' Fixed width from the preferred size plus 8 pixels of spacing; for example, a
                ' preferred width of 120 gives 128.
                editor.Width = editor.PreferredSize.Width + 8
                row.Controls.Add(editor)
            Next

            m_ItemsLayout.Controls.Add(row)
        Next

        AddExtraControlsToLayout()
    End Sub

    Private Sub DisposeItemsLayout()
        If m_ItemsLayout Is Nothing Then Return

        ' Child controls are disposed before the panel itself, and then every control is removed
        ' from the container.
        Me.DisposeContainerControls(m_ItemsLayout)
        m_ItemsLayout.Dispose()
        m_ItemsLayout = Nothing
        ControlContainer.Controls.Clear()
    End Sub

End Class
