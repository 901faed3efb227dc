' Shows the outcome of a synchronization run as the results page of a wizard, one list row per
' device, and builds those outcomes from the results of the individual tasks. On its first display
' the page reads the device results from the WizardData that the wizard shares between pages,
' fills the list, then calls Finish on the wizard. Each row keeps its DeviceSynchronizationResult
' in its Tag, so clicking the row's Details link can open a dialog for that device.
' DeviceSynchronizationResult derives its cancelled, success and error-message values from its
' task list every time they are read.
Imports Braretix.Win.Wizard
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms.Synchronization
Public Class SynchronizationResults
    Implements IWizardPage

    Private m_Application As GplApplication
    Private m_Wizard As WizardManager
    ''' <summary>
    ''' Set before LoadData runs, so the list is filled at most once. Showing the page again would
    ''' otherwise add every device's rows a second time.
    ''' </summary>
    Private m_DataLoaded As Boolean
    Private m_PageMapIcon As Image

#Region " Wizard Page Implementation "

    Public ReadOnly Property CanBeShown As Boolean Implements IWizardPage.CanBeShown
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ControlToDisplay As System.Windows.Forms.Control Implements IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property MapDescription As String Implements IWizardPage.MapDescription
        Get
            Return "Results"
        End Get
    End Property

    Public ReadOnly Property PageDescription As String Implements IWizardPage.PageDescription
        Get
            Return "View synchronization results"
        End Get
    End Property

    Public ReadOnly Property PageImage As System.Drawing.Image Implements IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Public Property PageMapIcon As System.Drawing.Image Implements IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(ByVal value As System.Drawing.Image)
            m_PageMapIcon = value
        End Set
    End Property

    Public Property Wizard As WizardManager Implements IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(ByVal value As WizardManager)
            m_Wizard = value
        End Set
    End Property

#End Region

#Region "Properties"

    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' The flag is set first, then the rows are loaded, then Finish is called. Later calls do
    ''' nothing.
    ''' </summary>
    Public Sub ShowPage() Implements IWizardPage.ShowPage
        If Not m_DataLoaded Then
            m_DataLoaded = True
            LoadData()
            m_Wizard.Finish()
        End If
    End Sub

    ''' <summary>
    ''' Cancel is always allowed. Before returning, it sets RaiseCloseEventOnCancel and calls Finish
    ''' on the wizard.
    ''' </summary>
    Public Function CanCancel() As Boolean Implements IWizardPage.CanCancel
        m_Wizard.RaiseCloseEventOnCancel = True
        m_Wizard.Finish()
        Return True
    End Function

    Public Function CanChangePage(ByVal direction As PageChangeDirection) As Boolean Implements IWizardPage.CanChangePage
        Return True
    End Function

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Needs m_Wizard to be set and GetData to return data with a DeviceResults list. Each row gets
    ''' the device path, a coloured status, the error text and an underlined Details link, in that
    ''' column order.
    ''' </summary>
    Private Sub LoadData()
        Dim results As List(Of DeviceSynchronizationResult) = m_Wizard.GetData(Of WizardData)().DeviceResults
        For Each result In results

            'This is the node for the device
            Dim item As ListViewItem = ListView1.Items.Add(result.Device.Path)
            ' Without this, the row's own style would override the colours and the underline font
            ' set on the subitems below.
            item.UseItemStyleForSubItems = False
            ' The link-click handler reads the result back from here.
            item.Tag = (result)
                ' Cancellation is tested before success, so CANCELLED wins. For example, a device
                ' with one task that has Success False and CancelledByUser True shows CANCELLED,
                ' not FAILED.
                If result.HasBeenCancelled Then
                    item.SubItems.Add("CANCELLED").ForeColor = Color.Red
                Else
                    If result.SynchronizationSucceeded Then
                        item.SubItems.Add("SUCCESS").ForeColor = Color.Green
                    Else
                        item.SubItems.Add("FAILED").ForeColor = Color.Red
                    End If
                End If
                ' A subitem is added even when there is no message. This keeps "Details" in the
                ' same column for every row.
                If String.IsNullOrEmpty(result.ErrorMessage) Then
                    item.SubItems.Add(String.Empty)
                Else
                    item.SubItems.Add(result.ErrorMessage)
                End If
                Dim detailsSubItem As ListViewItem.ListViewSubItem = item.SubItems.Add("Details")
                detailsSubItem.Font = New Font(ListView1.Font, FontStyle.Underline)
                detailsSubItem.ForeColor = Color.Blue
                ' DetailsColumn.Index must be the column that the "Details" subitem just landed
                ' in, or the link lands on different text.
                ListView1.AddTextLink(item, DetailsColumn.Index)
        Next
    End Sub


    Private Sub ListView1_TextLinkClick(ByVal sender As Object, ByVal e As Braretix.Win.Controls.TextLinkClickEventArgs) Handles ListView1.TextLinkClick
        ' DirectCast throws if Tag holds some other type. A Tag of Nothing passes through and is
        ' skipped below.
        Dim result As DeviceSynchronizationResult = DirectCast(e.Item.Tag, DeviceSynchronizationResult)
        If result IsNot Nothing Then
            ' Using disposes the modal dialog once it has been closed.
            Using dialog As New DeviceResultDisplay
                dialog.DeviceResult = result
                dialog.ShowDialog()
            End Using
        End If
    End Sub


#End Region

End Class

''' <summary>
''' Holds one device's synchronization outcome. The status properties are recomputed from
''' SynchronizationTaskResults on every read rather than stored.
''' </summary>
Public Class DeviceSynchronizationResult

    Public Sub New()

    End Sub

    Private m_Device As IDevice
    Public Property Device As IDevice
        Get
            Return m_Device
        End Get
        Set(ByVal value As IDevice)
            m_Device = value
        End Set
    End Property

    Public ReadOnly Property HasBeenCancelled As Boolean
        Get
            Dim cancelled As Boolean = False
            ' Stops at the first task cancelled by the user. An empty task list gives False.
            For Each result In m_SynchronizationTaskResults
                If result.CancelledByUser Then
                    cancelled = True
                    Exit For
                End If
            Next
            Return cancelled
        End Get
    End Property

    Public ReadOnly Property SynchronizationSucceeded As Boolean
        Get
            ' Starts as True, so an empty task list counts as success. A single task with Success
            ' False makes the result False.
            Dim succeeded As Boolean = True
            For Each result In m_SynchronizationTaskResults
                If result.Success = False Then
                    succeeded = False
                    Exit For
                End If
            Next
            Return succeeded
        End Get
    End Property

    ''' <summary>
    ''' ReadOnly only prevents the list from being replaced. Callers add their task results to this
    ''' same instance.
    ''' </summary>
    Private m_SynchronizationTaskResults As New List(Of SynchronizationTaskResult)
    Public ReadOnly Property SynchronizationTaskResults As List(Of SynchronizationTaskResult)
        Get
            Return m_SynchronizationTaskResults
        End Get
    End Property

    Private m_ErrorMessage As String
    Public Property ErrorMessage As String
        Get
            ' An explicitly set message wins. Otherwise the first failed task with a non-empty
            ' message is used. For example, with tasks {Success True, "x"} and {Success False,
            ' "timeout"}, the getter returns "timeout". When neither applies it returns
            ' String.Empty, never Nothing.
            If Not String.IsNullOrEmpty(m_ErrorMessage) Then
                Return m_ErrorMessage
            Else
                For Each result In m_SynchronizationTaskResults
                    If result.Success = False AndAlso (Not String.IsNullOrEmpty(result.ErrorMessage)) Then
                        Return result.ErrorMessage
                    End If
                Next
                Return String.Empty
            End If
        End Get
        Set(ByVal value As String)
            m_ErrorMessage = value
        End Set
    End Property

    Private m_SynchronizationStartDate As Date
    ''' <summary>
    ''' Stored as given. Nothing in this class compares it with SynchronizationEndDate.
    ''' </summary>
    Public Property SynchronizationStartDate As Date
        Get
            Return m_SynchronizationStartDate
        End Get
        Set(ByVal value As Date)
            m_SynchronizationStartDate = value
        End Set
    End Property

    Private m_SynchronizationEndDate As Date
    Public Property SynchronizationEndDate As Date
        Get
            Return m_SynchronizationEndDate
        End Get
        Set(ByVal value As Date)
            m_SynchronizationEndDate = value
        End Set
    End Property
End Class

End Namespace
