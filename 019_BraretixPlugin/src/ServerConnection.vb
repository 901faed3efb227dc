' Shows one entry per IDirectConnectionHandler in a combo box, added in list order so the selected
' index picks the handler. Choosing an entry swaps that handler's parameters control into the
' panel and resizes the dialog to fit it, and it follows later size changes through the handler's
' event. Connect passes the runtime manager to the current handler and sets DialogResult to OK
' only when that call returns without throwing.
Imports Braretix.Shared.Runtime

''' <summary>
''' The server connection dialog: the user picks the kind of server, fills in its parameters and
''' connects. The image and the back color can be customized by a skin.
''' </summary>
Public Class ServerConnection

    Private ReadOnly m_RuntimeManager As ApplicationRuntimeManager
    Private ReadOnly m_Handlers As List(Of IDirectConnectionHandler)
    Private m_CurrentHandler As IDirectConnectionHandler

    Public Sub New(runtimeManager As ApplicationRuntimeManager, handlers As List(Of IDirectConnectionHandler))
        InitializeComponent()

        m_RuntimeManager = runtimeManager
        m_Handlers = handlers

        Me.Text = ApplicationInformation.ApplicationName
        Me.picImage.Image = CType(CustomizablePropertyManager.GetPropertyValue(GetType(ServerConnection), "Image", Nothing), Image)
        Me.BackColor = CType(CustomizablePropertyManager.GetPropertyValue(GetType(ServerConnection), "BackColor", Me.BackColor), Color)
        ' The Help button shows only when a help file path is set.
        Me.btnHelp.Visible = Not String.IsNullOrEmpty(runtimeManager.ServerConnectionHelpFilePath)

        For Each handler As IDirectConnectionHandler In handlers
            cbServerType.Items.Add(handler.DisplayName)
        Next
        ' Setting SelectedIndex raises SelectedIndexChanged, which shows the first handler's
        ' parameters.
        If cbServerType.Items.Count > 0 Then
            cbServerType.SelectedIndex = 0
        End If
    End Sub

    Private Sub cbServerType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbServerType.SelectedIndexChanged
        ' The previous handler is unhooked and its control removed, so only one control sits in
        ' the panel and a hidden handler can no longer resize the dialog.
        If m_CurrentHandler IsNot Nothing Then
            RemoveHandler m_CurrentHandler.ConnectionHandlerSizeChanged, AddressOf OnConnectionHandlerSizeChanged
            pnlParameters.Controls.Remove(m_CurrentHandler.ParametersControl)
        End If

        m_CurrentHandler = m_Handlers(cbServerType.SelectedIndex)

        Dim parametersControl As Control = m_CurrentHandler.ParametersControl
        parametersControl.Dock = DockStyle.Top
        pnlParameters.Controls.Add(parametersControl)
        AddHandler m_CurrentHandler.ConnectionHandlerSizeChanged, AddressOf OnConnectionHandlerSizeChanged
        FitParameters()

        m_CurrentHandler.Activate()
    End Sub

    Private Sub OnConnectionHandlerSizeChanged(sender As Object, e As EventArgs)
        FitParameters()
    End Sub

    ''' <summary>
    ''' Grows or shrinks the dialog so the parameters control shows whole.
    ''' </summary>
    Private Sub FitParameters()
        ' The dialog changes by the height difference: if the panel is 120 and the control 180,
        ' the dialog grows by 60.
        Me.Height += m_CurrentHandler.ParametersControl.Height - pnlParameters.Height
    End Sub

    Private Sub btnConnect_Click(sender As Object, e As EventArgs) Handles btnConnect.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            ' On failure the message is shown and DialogResult stays unset, so the dialog remains
            ' open; Finally restores the cursor either way.
            m_CurrentHandler.Connect(m_RuntimeManager)
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        Help.ShowHelp(Me, m_RuntimeManager.ServerConnectionHelpFilePath, HelpNavigator.TopicId, m_RuntimeManager.ServerConnectionHelpFileTopicId.ToString())
    End Sub

End Class
