' Hosts a LonExplorer control filled into a dialog, bound to the shared LNS object server, and
' reports the explorer's selection after OK or Cancel sets the dialog result. With KeepOpen set,
' both buttons hide the form instead of closing it, and the Load handler builds the explorer only
' on the first load, so one instance and its loaded view can be shown again.
Namespace Lon.Design
Public Class LonExplorerForm

#Region " Membres "

    Private m_KeepOpen As Boolean
    Dim m_Explorer As New LonExplorer
    Private m_FirstTime As Boolean = True

#End Region

#Region " Properties "

    ''' <summary>
    ''' Reads the explorer's current selection, so it is meaningful after the dialog returns;
    ''' assigned values are not stored.
    ''' </summary>
    Public Property SelectedObject As Object
        Set(value As Object)
        End Set
        Get
            Return m_Explorer.SelectedObject
        End Get
    End Property

    Public Property KeepOpen As Boolean
        Set(value As Boolean)
            m_KeepOpen = value
        End Set
        Get
            Return m_KeepOpen
        End Get
    End Property

#End Region

#Region " Models "

    Private Sub LonExplorerForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' On later loads of a kept-open form this is skipped, so the explorer is not added to
        ' Controls or loaded a second time.
        If m_KeepOpen = False OrElse m_FirstTime = True Then
            m_Explorer.Dock = DockStyle.Fill
            m_Explorer.ObjectServer = Data.Lon.Lns.LnsObjectServer.Instance
            Me.Controls.Add(m_Explorer)
            m_Explorer.LoadView()
            m_FirstTime = False
        End If
    End Sub

#End Region

#Region " Gestionnaire d'événements "

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        If m_KeepOpen Then
            Me.Hide()
        Else
            Me.Close()
        End If
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        If m_KeepOpen Then
            Me.Hide()
        Else
            Me.Close()
        End If
    End Sub
#End Region

End Class
End Namespace
