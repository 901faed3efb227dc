' Layout and mouse services for property editors. Given any editor, the layout service finds the
' nearest enclosing CollectionPropertyEditor, or uses the editor itself if it is one. It then
' gathers the PropertyEditors nested under that editor's CompositePropertyEditor descendants and
' gives all their name labels one shared width so that they line up. The mouse service highlights
' a leaf editor's name label on enter and restores it on leave; composite and collection editors
' are left unchanged.
Imports Braretix.Network.Win

Namespace Views.Template.Services

    Public Class DefaultLayoutPropertyEditorLayoutService
        Implements IPropertyEditorLayoutService

        ''' <summary>
        ''' Pixels added to each label's preferred width before the widest label is chosen.
        ''' </summary>
        Private Const ControlContainerSpacing As Integer = 20

        ''' <summary>
        ''' Returns True when a collection editor was found and its labels resized. It returns False
        ''' for an editor with no CollectionPropertyEditor ancestor, whose labels are left
        ''' unchanged.
        ''' </summary>
        Public Function AdjustNameLabelWidth(editor As PropertyEditor) As Boolean Implements IPropertyEditorLayoutService.AdjustNameLabelWidth

            Dim result As Boolean = False
            Dim collectionEditor As CollectionPropertyEditor = Nothing

            ' Est-ce que l'éditeur que l'on a passé était un CollectionPropertyEditor ?
            If TypeOf editor Is CollectionPropertyEditor Then

                Me.SetCollectionLabelsWidths(DirectCast(editor, CollectionPropertyEditor))
                result = True

            Else

                ' Non : On essaye donc de vérifier si cet éditeur n'es pas contenu dans un autre 
                collectionEditor = Me.GetCollectionPropertyEditor(editor)
                If (collectionEditor Is Nothing) = False Then
                    Me.SetCollectionLabelsWidths(collectionEditor)
                    result = True
                End If

            End If

            Return result

        End Function

#Region "Private Implementation"

        ''' <summary>
        ''' Collection happens in two stages: first the composite editors are found, then the leaf
        ''' editors under each one. Editors that sit under no composite are not collected.
        ''' </summary>
        Private Function GetEditors(collectionEditor As CollectionPropertyEditor) As List(Of PropertyEditor)

            Dim propertyEditorList As New List(Of PropertyEditor)
            Dim compositeList As New List(Of CompositePropertyEditor)

            ' nous récupérons tout d'abord tous les controls de type CompositePropertyEditor
            Me.GetCompositePropertyEditors(collectionEditor, compositeList)

            'je récupère ensuite tous sinle-editor
            For Each compositeEditor As CompositePropertyEditor In compositeList
                Me.GetSinglePropertyEditors(compositeEditor, propertyEditorList)
            Next

            Return propertyEditorList

        End Function

        ''' <summary>
        ''' Recursion stops at the first composite editor in each branch, so a composite nested
        ''' inside another composite is not listed on its own.
        ''' </summary>
        Private Sub GetCompositePropertyEditors(rootControl As Control, compositeList As List(Of CompositePropertyEditor))

            For Each control As Object In rootControl.Controls
                If (TypeOf control Is CompositePropertyEditor) Then
                    compositeList.Add(DirectCast(control, CompositePropertyEditor))
                Else
                    Me.GetCompositePropertyEditors(control, compositeList)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Each branch stops at the first PropertyEditor found, so editors nested inside an editor
        ''' that has already been collected are not added.
        ''' </summary>
        Private Sub GetSinglePropertyEditors(rootControl As Control, editorList As List(Of PropertyEditor))

            For Each control As Object In rootControl.Controls
                If (TypeOf control Is PropertyEditor) Then
                    editorList.Add(DirectCast(control, PropertyEditor))
                Else
                    Me.GetSinglePropertyEditors(control, editorList)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Each label's preferred width plus 20 is compared, and the largest result is applied to
        ''' every label. For example, preferred widths of 60 and 85 give 80 and 105, so every label
        ''' is set to 105. An empty list changes nothing.
        ''' </summary>
        Private Sub SetCollectionLabelsWidths(editor As CollectionPropertyEditor)

            Dim propertyEditorList As List(Of PropertyEditor) = Me.GetEditors(editor)
            Dim maxWidth As Integer = 0

            ' Récupère toutes les valeurs de widht afin de déterminer la valeur max.
            For Each propertyEditor As PropertyEditor In propertyEditorList
                If (propertyEditor.PropertyNameLabel.PreferredWidth + ControlContainerSpacing > maxWidth) Then
                    maxWidth = propertyEditor.PropertyNameLabel.PreferredWidth + ControlContainerSpacing
                End If
            Next

            ' Maintenant nous appliquons cette valeur à tous les label du CollectionEditor.
            For Each propertyEditor As PropertyEditor In propertyEditorList
                propertyEditor.PropertyNameLabel.Width = maxWidth
            Next

        End Sub

        Private Function GetCollectionPropertyEditor(editor As PropertyEditor) As CollectionPropertyEditor

            Return Me.FindCollectionEditor(editor)

        End Function

        ''' <summary>
        ''' The method walks up the Parent chain recursively, starting from the parent so that the
        ''' control itself is never tested. It returns the nearest CollectionPropertyEditor
        ''' ancestor, or Nothing once the top of the chain is reached.
        ''' </summary>
        Private Function FindCollectionEditor(control As Control) As CollectionPropertyEditor

            Dim parentControl As Control = Nothing

            If (control.Parent Is Nothing) = False Then

                ' Avons-nous trouvé le CollectionEditor
                If (TypeOf control.Parent Is CollectionPropertyEditor) Then
                    parentControl = control.Parent
                Else

                    ' Remonte la chaine parente.
                    parentControl = Me.FindCollectionEditor(control.Parent)

                End If

            Else
                parentControl = Nothing
            End If

            Return parentControl

        End Function

#End Region

    End Class

    ''' <summary>
    ''' Mouse down and mouse up do nothing. Only entering and leaving change the name label.
    ''' </summary>
    Public Class DefaultLayoutPropertyEditorMouseEventsService
        Implements IPropertyEditorMouseEventsService

        Public Sub OnPropertyMouseDown(ByVal editor As PropertyEditor, ByVal e As EventArgs) Implements IPropertyEditorMouseEventsService.OnPropertyMouseDown

        End Sub

        Public Sub OnPropertyMouseEnter(ByVal editor As PropertyEditor, ByVal e As EventArgs) Implements IPropertyEditorMouseEventsService.OnPropertyMouseEnter

            ' Only leaf editors are highlighted; composite and collection editors keep their label
            ' unchanged.
            If (TypeOf editor Is CompositePropertyEditor = False) AndAlso (TypeOf editor Is CollectionPropertyEditor = False) Then

                editor.PropertyNameLabel.ForeColor = SystemColors.Highlight
                editor.PropertyNameLabel.Cursor = Windows.Forms.Cursors.Hand

            End If

        End Sub

        Public Sub OnPropertyMouseLeave(ByVal editor As PropertyEditor, ByVal e As EventArgs) Implements IPropertyEditorMouseEventsService.OnPropertyMouseLeave

            If (TypeOf editor Is CompositePropertyEditor = False) AndAlso (TypeOf editor Is CollectionPropertyEditor = False) Then

                ' On leave the label takes the editor's ForeColor rather than a saved earlier
                ' colour, so any label colour set elsewhere is replaced.
                editor.PropertyNameLabel.ForeColor = editor.ForeColor
                editor.PropertyNameLabel.Cursor = Cursors.Default

            End If

        End Sub

        Public Sub OnPropertyMouseUp(ByVal editor As PropertyEditor, ByVal e As MouseEventArgs) Implements IPropertyEditorMouseEventsService.OnPropertyMouseUp

        End Sub

    End Class

End Namespace
