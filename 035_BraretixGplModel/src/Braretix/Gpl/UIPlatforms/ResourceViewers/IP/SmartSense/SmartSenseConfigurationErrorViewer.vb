' Shows SmartSense errors, warnings and messages in a read-only grid under an Output messages
' heading, and lets a double-click jump to the object a row concerns. The constructor builds the
' grid. LoadErrorGrid fills it and stores each error's entity in its row Tag. The double-click
' handler reads that Tag back and asks TreeManager, which must be assigned by then, to select the
' matching tree node.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.IP
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win.ToolboxUIComponents
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Shared.Properties

Namespace Global.Braretix.Gpl.UIPlatforms.ResourceViewers.IP.SmartSense
  Public Class SmartSenseConfigurationErrorViewer
    Implements IObjectTreeDisplayControl


    ''' <summary>
    ''' Name constants identify columns in code; Text constants are header captions, empty for the
    ''' icon and filler columns.
    ''' </summary>
    Private Const IconColumnName As String = "Icon"
    Private Const IconColumnText As String = ""
    Private Const EntityColumnName As String = "Entity"
    Private Const EntityColumnText As String = "Object"
    Private Const DescriptionColumnName As String = "Description"
    Private Const DescriptionColumnText As String = "Description"
    Private Const FillingColumnName As String = "Filling"
    Private Const FillingColumnText As String = ""

    Private m_TreeManager As DisplayableObjectTreeManager


    ''' <summary>
    ''' Severity icons are fetched once per viewer and reused for every row that
    ''' GetErrorSeverityIcon assigns.
    ''' </summary>
    Private CritialImage As Image = GplApplication.GetApplicationImage("CriticalError")
    Private WarningImage As Image = GplApplication.GetApplicationImage("Warning")
    Private MessageImage As Image = GplApplication.GetApplicationImage("AboutSmall")

    Public Property TreeManager As DisplayableObjectTreeManager Implements IObjectTreeDisplayControl.TreeManager
      Get
        Return Me.m_TreeManager
      End Get
      Set(value As DisplayableObjectTreeManager)
        If value Is Me.m_TreeManager Then
          Return
        End If
        Me.m_TreeManager = value
      End Set
    End Property

    Public Sub New()
      Me.BuidUI()
    End Sub

    Private Sub BuidUI()

      Me.m_ErrorGrid = Me.CreateErrorGrid()
      Me.m_ErrorGrid.Dock = DockStyle.Fill

      ' A one-pixel white label docked to the top serves as a thin rule above the grid.
      Dim splitter = New Label()
      splitter.Dock = System.Windows.Forms.DockStyle.Top

      splitter.AutoSize = False
      splitter.BackColor = Color.White
      splitter.Text = String.Empty
      splitter.Height = 1

      Dim panel = New Panel()
      panel.Controls.Add(splitter)
      panel.Controls.Add(Me.m_ErrorGrid)

      Dim ErrorMessagePropertyGroup = New PropertyGroup("Output messages")
      Dim ErrorMessageObjectProperties = New List(Of ObjectProperty)
      ' Wraps the panel under the Output messages heading with 5 pixels of top padding and no
      ' visibility toggle.
      Dim layoutControl = (New LabelUIStyler With {.AllowToggleVisibility = False, .PropertyContainerPadding = New Padding(0, 5, 0, 0)}).StyleGroup(Nothing, panel, ErrorMessagePropertyGroup)

      layoutControl.Dock = DockStyle.Fill

      Me.Controls.Add(layoutControl)

      ' Form rendering properties
      Me.AutoScroll = True
      Me.BackColor = Color.White
      Me.Padding = New Padding(8, 8, 8, 0)
      ' Moving the grid to the front makes WinForms dock the Top label first, so the Fill grid
      ' takes only the space below it instead of being covered by the label.
      Me.m_ErrorGrid.BringToFront()

    End Sub

    Private Function CreateErrorGrid() As DataGridView

      ' Column display parameters

      Dim iconColumn = New DataGridViewImageColumn() With {.Name = IconColumnName, .HeaderText = IconColumnText, .MinimumWidth = 35}
      Dim entityColumn = New DataGridViewTextBoxColumn() With {.Name = EntityColumnName, .HeaderText = EntityColumnText, .MinimumWidth = 100}
      Dim descriptionColumn = New DataGridViewTextBoxColumn() With {.Name = DescriptionColumnName, .HeaderText = DescriptionColumnText, .MinimumWidth = 200}
      ' The filler column absorbs whatever width the other three leave, so rows span the grid
      ' without stretching the description.
      Dim fillingColumn = New DataGridViewTextBoxColumn() With {.Name = FillingColumnName, .HeaderText = FillingColumnText, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill}

      ' Grid creations

      Dim grid = New DataGridView()
      grid.GridColor = Color.LightGray
      grid.BackgroundColor = System.Drawing.SystemColors.Control
      grid.BorderStyle = BorderStyle.None
      grid.ShowCellToolTips = False
      grid.ReadOnly = True
      grid.MultiSelect = False
      grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
      grid.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False
      grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
      grid.Columns.AddRange(New DataGridViewColumn() {iconColumn, entityColumn, descriptionColumn, fillingColumn})
      grid.RowTemplate.DefaultCellStyle.Padding = New Padding(0, 0, 10, 0)
      grid.RowHeadersVisible = False
      grid.AllowUserToAddRows = False
      ' Set once the columns are in and the new row is gone: Mono sizes the columns at once.
      grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
      grid.AllowUserToDeleteRows = False
      grid.AllowUserToResizeRows = False

      Return grid

    End Function

    ''' <summary>
    ''' Clears and reloads the grid with criticals first, then warnings, then messages, so each call
    ''' replaces the previous contents; does nothing before the grid exists.
    ''' </summary>
    Public Sub LoadErrorGrid(ByVal errors As SmartSenseErrorCollection)
      If Me.m_ErrorGrid Is Nothing Then
        Return
      End If


      Me.m_ErrorGrid.Rows.Clear()
      Me.LoadErrorsIntoGrid(errors.Criticals)
      Me.LoadErrorsIntoGrid(errors.Warnings)
      Me.LoadErrorsIntoGrid(errors.Messages)

    End Sub

    Private Sub LoadErrorsIntoGrid(ByVal errors As IEnumerable(Of SmartSenseError))
      For Each e In errors
        Dim severityImage As Image = Me.GetErrorSeverityIcon(e)
        ' Errors without an entity show a blank Object cell and a Nothing Tag, so double-clicking
        ' them selects nothing.
        Dim EntityName As String = If(e.EntityInError IsNot Nothing, e.EntityInError.Name, String.Empty)
        Dim Message As String = e.Message

        Dim index = Me.m_ErrorGrid.Rows.Add(severityImage, EntityName, Message)
        Me.m_ErrorGrid.Rows(index).Tag = e.EntityInError
      Next
    End Sub

    Private Function GetErrorSeverityIcon(ByVal [error] As SmartSenseError) As Image
      ' The icon comes from Severity, not from the collection the error was listed in; any other
      ' severity gets the message icon.
      Select Case [error].Severity
        Case ErrorSeverity.Critical
          Return CritialImage
        Case ErrorSeverity.Warning
          Return WarningImage
        Case Else
          Return MessageImage
      End Select
    End Function

    Private Sub OnResourceGridDoubleClicked(sender As Object, e As MouseEventArgs) Handles m_ErrorGrid.DoubleClick
      If e.Button <> MouseButtons.Left OrElse Me.m_ErrorGrid.Rows.Count = 0 Then
        Return
      End If


      ' The click point is taken from the current cursor position in grid coordinates; a header
      ' hit gives RowIndex -1, which the check below skips.
      Dim p = Me.m_ErrorGrid.PointToClient(Cursor.Position)
      Dim table = Me.m_ErrorGrid.HitTest(p.X, p.Y)
      If table IsNot Nothing AndAlso table.RowIndex >= 0 Then
        Dim entity As ISmartSenseEntity = TryCast(Me.m_ErrorGrid.Rows(table.RowIndex).Tag, ISmartSenseEntity)

        If entity IsNot Nothing Then
          ' Matches the tree node whose Container is this same entity instance, by reference, and
          ' selects it only if one is found.
          Dim pco = Me.TreeManager.FindObject(Of PropertyContainerDisplayableObject)(Function(obj) obj.Container Is entity)
          If pco IsNot Nothing Then
            Me.TreeManager.RequestSelection(pco)
          End If
        End If

      End If


    End Sub
  End Class
End Namespace
