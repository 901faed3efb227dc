Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolTip

Namespace Panes

    ''' <summary>
    '''   This control is used to display the list of compilation errors.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ErrorList
        Inherits ListView


        ''' <summary>
        '''   Gets or sets the <see cref="GplApplication">GplApplication</see> object that controls this
        '''   <see cref="ErrorList">ErrorList</see>.
        ''' </summary>
        ''' <value>The <see cref="GplApplication">GplApplication</see> object that controls this
        '''   <see cref="ErrorList">ErrorList</see>.</value>
        ''' <remarks></remarks>
        Public Property Application() As GplApplication
            Get
                Return m_Application
            End Get
            Set(ByVal Value As GplApplication)
                m_Application = Value
            End Set
        End Property

        Private m_Application As GplApplication


        Private m_ToolTipManager As New UltraToolTipManager()

        ' Imagelist for the listview control.
        Private m_Images As New ImageList()

        ''' <summary>
        '''   Creates a new <see cref="ErrorList">ErrorList</see> instance.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Ten seconds, in milliseconds.
            m_ToolTipManager.AutoPopDelay = 10000
            m_ToolTipManager.DisplayStyle = ToolTipDisplayStyle.Office2007

            ' Initialize the imagelist
            ' Must be in the same order as ErrorSeverity.
            m_Images.TransparentColor = Color.Transparent
            ' AddError uses the numeric severity directly as ImageIndex. Inserting or reordering
            ' images changes which icon each severity shows.
            m_Images.Images.Add(GplApplication.GetApplicationImage("CriticalError"))
            m_Images.Images.Add(GplApplication.GetApplicationImage("Warning"))
            m_Images.Images.Add(GplApplication.GetApplicationImage("Information"))

            ' Initialize default properties.
            Me.Name = "ErrorList"

            ' Columns of the listview.
            Me.Columns.Add(New ColumnHeader() With {.Width = 46, .Text = ""})
            Me.Columns.Add(New ColumnHeader() With {.Width = 436, .Text = "Message"})
            Me.Columns.Add(New ColumnHeader() With {.Width = 262, .Text = "Location"})

            Me.Font = New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            Me.FullRowSelect = True
            Me.GridLines = True
            Me.HideSelection = False
            Me.MultiSelect = False
            Me.SmallImageList = m_Images
            Me.UseCompatibleStateImageBehavior = False
            Me.View = View.Details

        End Sub

        ''' <summary>
        '''   If the user double-clicks on an error item, then the GPL document that contains the error is displayed and 
        '''   the faulty block is selected.
        ''' </summary>
        ''' <param name="e">Event argument.</param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)

            ' The base call runs first, so DoubleClick subscribers are notified even when no item
            ' is selected.
            MyBase.OnDoubleClick(e)

            If Me.SelectedItems.Count = 0 Then Exit Sub

            ' AddError always stores a CompilationError in Tag. An item added any other way would
            ' make this cast fail.
            Dim info As Model.Compilation.CompilationError = DirectCast(Me.SelectedItems(0).Tag, Model.Compilation.CompilationError)


            If info.Block IsNot Nothing Then

                ' The result must be a DrawingDocumentController or Nothing, otherwise DirectCast
                ' throws.
                Dim documentController = DirectCast(Application.ProjectManager.GetDocumentControllerFromDocument(info.Document, True), Documents.DrawingDocumentController)

                If documentController Is Nothing Then
                    ' A block can be theoretically deleted while its document is also
                    ' not opened anymore. In such case, ignore the double click.
                    If info.Resource IsNot Nothing Then
                        Application.UIPlatform.ShowResource(info.Resource)
                    End If
                    Exit Sub
                End If

                Application.ProjectManager.ActivateDocument(documentController)

                ' Block being the document object itself marks an error that belongs to an
                ' exported port of the document, not to a block.
                If info.Block Is info.Document AndAlso TypeOf info.Port Is Model.Shapes.Blocks.ExportedPort Then
                    ' The error is not related to a block, the error is related to an exported port.
                    If info.Port.Block IsNot Nothing AndAlso info.Port.Block.IsInsideProject Then
                        ' If the port is in neither port list of its block, the error is stale and
                        ' the item is removed below.
                        If (info.Port.Block.InputPorts.Contains(info.Port)) OrElse (info.Port.Block.OutputPorts.Contains(info.Port)) Then
                            documentController.EnsureGraphicalObjectVisible(info.Port, True)
                            Me.DisplayErrorToolTip(info)
                            Exit Sub
                        End If
                    End If
                    ' The exported port doesn't exist anymore in its owning block => Remove the error from the error list.
                    Me.SelectedItems(0).Remove()
                Else
                    If info.Block.IsInsideProject Then
                        documentController.EnsureGraphicalObjectVisible(info.Block, True)
                        Me.DisplayErrorToolTip(info)
                    Else
                        ' The block doesn't exist anymore in the document => Remove the error from the error list.
                        Me.SelectedItems(0).Remove()
                    End If
                End If

            ElseIf info.Resource IsNot Nothing Then
                ' Show the resource that is the location of the error.
                Application.UIPlatform.ShowResource(info.Resource)
            End If

        End Sub


        ''' <summary>
        ''' Displays the list of compilation errors contained within 
        ''' the specified <paramref name="output"/> object.
        ''' </summary>
        ''' <param name="output">The <see cref="Model.Compilation.CompilationOutput">CompilationOutput</see> containing the list of compilation
        ''' errors to display.</param>
        ''' <remarks></remarks>
        Public Sub DisplayErrors(ByVal output As Model.Compilation.CompilationOutput)
            Me.DisplayErrors(output, True)
        End Sub


        ''' <summary>
        ''' Displays the list of compilation errors contained within 
        ''' the specified <paramref name="output"/> object.
        ''' </summary>
        ''' <param name="output">The <see cref="Model.Compilation.CompilationOutput">CompilationOutput</see> containing the list of compilation
        ''' errors to display.</param>
        ''' <param name="showErrorPaneAutomatically">
        ''' Indicates whether or not the error pane must automatically be displayed if there are errors.
        ''' </param>
        ''' <remarks></remarks>
        Public Sub DisplayErrors(ByVal output As Model.Compilation.CompilationOutput, ByVal showErrorPaneAutomatically As Boolean)

            If Me.InvokeRequired Then
                ' BeginInvoke returns at once. output.Errors is read when the posted call runs on
                ' the UI thread, not when it is posted.
                Me.BeginInvoke(New Action(Of Model.Compilation.CompilationOutput, Boolean)(AddressOf DisplayErrors), output, showErrorPaneAutomatically)
                Exit Sub
            End If

            Me.ClearErrors()

            ' ToArray iterates over a snapshot of the errors.
            For Each errorInfo In output.Errors.ToArray
                Me.AddError(errorInfo)
            Next

            If showErrorPaneAutomatically AndAlso output.Errors.Count > 0 Then
                Application.ShowErrorList()
            End If

        End Sub
        ''' <summary>
        '''   Adds the specified error to the error list.
        ''' </summary>
        ''' <param name="errorInfo">Error to print in the error list.</param>
        ''' <remarks></remarks>
        Public Overloads Sub AddError(ByVal errorInfo As Model.Compilation.CompilationError)
            ' The first column is a 1-based running number that restarts after ClearErrors.
            ' Removing an item on double-click does not renumber the others.
            Dim errorItem As New ListViewItem(CStr(Me.Items.Count + 1))
            errorItem.ImageIndex = errorInfo.Severity
            errorItem.Tag = errorInfo
            errorItem.SubItems.Add(errorInfo.Message)

            ' The Location column stays empty when the error has neither a document nor a
            ' resource. A CompositeBlock shows its full NamePath instead of its name.
            If errorInfo.Document IsNot Nothing Then
                If TypeOf (errorInfo.Document) Is Model.Shapes.Blocks.CompositeBlock Then
                    errorItem.SubItems.Add(DirectCast(errorInfo.Document, Model.Shapes.Blocks.CompositeBlock).NamePath)
                Else
                    errorItem.SubItems.Add(errorInfo.Document.Name)
                End If
            ElseIf errorInfo.Resource IsNot Nothing Then
                errorItem.SubItems.Add(errorInfo.Resource.GetDefaultNameToDisplay)
            End If

            Me.Items.Add(errorItem)
        End Sub
        ''' <summary>
        '''   Adds the specified error to the error list.
        ''' </summary>
        ''' <param name="message">Error message.</param>
        ''' <param name="severity">Error severity.</param>
        ''' <param name="showControl">Indicates if the error pane must show automatically or not.</param>
        ''' <remarks></remarks>
        Public Overloads Sub AddError(ByVal message As String, ByVal severity As Model.Compilation.ErrorSeverity, ByVal showControl As Boolean)

            Dim err As New Model.Compilation.CompilationError
            ' With no block, a double-click on this item only shows its resource, if one is set.
            err.Block = Nothing
            err.Document = Nothing
            err.Port = Nothing
            err.Severity = severity
            err.Message = message

            Me.AddError(err)

            If showControl Then
                Application.ShowErrorList()
            End If

        End Sub
        ''' <summary>
        '''   Clears all errors.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearErrors()
            Me.Items.Clear()
        End Sub

        ''' <summary>
        ''' Displays a tool tip giving information about the error.
        ''' </summary>
        Private Sub DisplayErrorToolTip(ByVal err As Model.Compilation.CompilationError)

            ' The setting is read on each call, so changes apply to the next double-click.
            If My.Settings.DisplayErrorTooltips Then

                ' Relies on the document activated in OnDoubleClick being the active document.
                Dim control = DirectCast(Application.ProjectManager.ActiveDocument.View, Documents.Views.IDrawingDocumentView)
                Dim icon As ToolTipImage
                Dim title = String.Empty

                ' A severity not listed here leaves the icon at its default and the title empty.
                Select Case err.Severity

                    Case Model.Compilation.ErrorSeverity.Critical
                        icon = ToolTipImage.Error
                        title = "Compilation Error"

                    Case Model.Compilation.ErrorSeverity.Message
                        icon = ToolTipImage.Info
                        title = "Compilation Message"

                    Case Model.Compilation.ErrorSeverity.Warning
                        icon = ToolTipImage.Warning
                        title = "Compilation Warning"

                End Select

                m_ToolTipManager.SetUltraToolTip(DirectCast(control, Control), New UltraToolTipInfo(err.Message, icon, title, DefaultableBoolean.True))

                Dim screenBounds As Rectangle

                If err.Port IsNot Nothing Then
                    screenBounds = control.GetGraphicalObjectScreenBounds(err.Port)
                    ' The tip is anchored at the top right of the bounds. Output ports, except
                    ' ExportedInputPort, are shifted left by their own width so the anchor falls
                    ' on their left edge. Example: X=100 and Width=10 become X=90, so Right=100.
                    If TypeOf err.Port Is Model.Shapes.Blocks.IOutputPort AndAlso Not TypeOf err.Port Is Model.Shapes.Blocks.ExportedInputPort Then
                        screenBounds.Offset(-screenBounds.Width, 0)
                    End If
                Else
                    screenBounds = control.GetGraphicalObjectScreenBounds(err.Block)
                End If

                m_ToolTipManager.ShowToolTip(DirectCast(control, Control), New Point(screenBounds.Right, screenBounds.Top))

            End If

        End Sub

    End Class

End Namespace
