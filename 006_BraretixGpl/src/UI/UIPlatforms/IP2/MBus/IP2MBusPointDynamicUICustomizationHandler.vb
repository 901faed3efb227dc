' Customizes the Index editor of an IP2 M-Bus point. It shows an error when another point already
' uses the same index, and it adds a "Select point..." link that reads points from the online
' device and copies the chosen one into the point. A point is registered the first time its Index
' editor is customized, and registration subscribes to Index value changes. Those changes, and the
' control's child-error evaluation, both re-run the duplicate check, and Dispose removes every
' subscription.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Gpl.UI.UIPlatforms.IP.MBus
Imports Braretix.Gpl.UI.UIPlatforms.IP2

Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree

Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Namespace UI.UIPlatforms.IP2.MBus
Public Class IP2MBusPointDynamicUICustomizationHandler
    Inherits DynamicUICustomizationHandler

#Region "Construction"

    ''' <summary>
    ''' Subscribes to the control's child-error evaluation at construction, and Dispose removes that
    ''' subscription again.
    ''' </summary>
    Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
        MyBase.New(dynamicUIControl)
        '  Evaluate current object levels
        AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
    End Sub

#End Region


#Region "Public Interface"
    Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub Dispose()
        If Not IsDisposed Then
            '  Detach handlers
            RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
            ' Iterates over a copy because UnregisterResourceHandlers removes each point from the
            ' set being walked.
            For Each res In m_RegisteredPoints.ToList()
                UnregisterResourceHandlers(res)
            Next
        End If
        ' The base Dispose runs even when the instance is already disposed; only the detaching of
        ' handlers is guarded.
        MyBase.Dispose()
    End Sub

#End Region

#Region "Implementation Details"

    ''' <summary>
    ''' Re-checks every registered point, not just one, because a change to one point's Index can
    ''' create or clear a duplicate on another.
    ''' </summary>
    Private Sub OnEvaluateChildErrors(sender As Object, e As EventArgs)
        '  Evaluate all points errors.
        For Each shape In m_RegisteredPoints.ToList()
            '  Evaluate errors.
            CheckErrors(shape)
        Next
    End Sub

    ''' <summary>
    ''' Skips points whose Index editor is not currently shown. It clears the error first so a
    ''' resolved duplicate stops being displayed, then sets it again only if IsIndexAlreadyInUse
    ''' reports a clash.
    ''' </summary>
    Private Sub CheckErrors(point As IP2MBusPoint)
        Dim propEditor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, point.Index)
        If propEditor Is Nothing OrElse propEditor Is Nothing Then
            Return
        End If
        propEditor.CustomError = String.Empty

        If point.IsIndexAlreadyInUse() Then
            propEditor.CustomError = "Index is already used by another point."
        End If
    End Sub

    ''' <summary>
    ''' Claims only the Index property of an IP2MBusPoint; all other properties, including the
    ''' point's other properties, are left to other handlers.
    ''' </summary>
    Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
        '  Shape Level PointType
        If TypeOf prop.Owner IsNot IP2MBusPoint Then
            Return False
        Else
            Dim iPoint As IP2MBusPoint = CType(prop.Owner, IP2MBusPoint)
            If prop Is iPoint.Index Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
        ' Stops when the base notification returns False, before any registration happens or any
        ' link is created.
        If Not MyBase.NotifyPropertyEditorCustomizing(prop, editor) Then
            Return
        End If

        Dim point As IP2MBusPoint = TryCast(prop.Owner, IP2MBusPoint)
        If point Is Nothing Then
            Return
        End If

        '  We need to register the object in order to perform additional
        '  handlers when values change
        RegisterPointHandlers(point)


        ' A new link is created each time this editor is customized, and its click closure
        ' captures this point so the selection writes back to it.
        If prop Is point.Index Then
            Dim clickLink As New LinkLabel
            With clickLink
                .AutoSize = True
                .Cursor = Cursors.Hand
                .Text = "Select point..."
                .Font = New Drawing.Font("Tahoma",8)
                .LinkColor = Drawing.Color.CornflowerBlue
                .Enabled = True
            End With

            AddHandler clickLink.Click,
              Sub(clickSender, clickEvent)
                  SelectPoint(point)
              End Sub

            editor.ExtraControls.Add(clickLink)

        End If
    End Sub

    ''' <summary>
    ''' The set guards against double subscription: a point that is already present keeps its single
    ''' ValueChanged handler.
    ''' </summary>
    Private Sub RegisterPointHandlers(point As IP2MBusPoint)
        If m_RegisteredPoints.Contains(point) = False Then
            m_RegisteredPoints.Add(point)
            AddHandler point.Index.ValueChanged, AddressOf OnIndexChanged
        End If
    End Sub

    ''' <summary>
    ''' Points that are not in the set are ignored, so calling this twice is harmless.
    ''' </summary>
    Private Sub UnregisterResourceHandlers(point As IP2MBusPoint)
        If m_RegisteredPoints.Contains(point) Then
            m_RegisteredPoints.Remove(point)
            RemoveHandler point.Index.ValueChanged, AddressOf OnIndexChanged
        End If
    End Sub

    ''' <summary>
    ''' Ignores points this handler did not register and events whose root reports no real value
    ''' change, then re-checks only the affected point.
    ''' </summary>
    Private Sub OnIndexChanged(sender As Object, e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
        '  Get containing resource and check if a point is registered.
        Dim point = e.RootEvent.Property.NearestOwner(Of IP2MBusPoint)()
        If point Is Nothing OrElse m_RegisteredPoints.Contains(point) = False OrElse Not e.RootEvent.ValueChanged Then Return

        '  Check if properties are still valid
        CheckErrors(point)
    End Sub

    ''' <summary>
    ''' Requires the device to be online; otherwise it shows an error and returns without touching
    ''' the point.
    ''' </summary>
    Private Sub SelectPoint(point As IP2MBusPoint)
        Dim resource = point.NearestOwner(Of IP2MBusDeviceResource)()
        Dim project = CType(resource, ResourceUsageInfo).Project

        If Not project.DevicePlatform.DeviceIsOnline Then
            MessageBox.Show("This action can only be done when the device is online.",
                            ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        '  Retrieve points info from the device
        Dim info As IP2MBusDeviceInfo
        Dim surrogatePlatform As IP2MBusDiscoveryManager
        ' Any failure while building the info or reading from the device is shown to the user and
        ' aborts the selection, and the Finally block restores the cursor on both paths.
        Try
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            info = CType(IP2MBusDeviceHelper.GetInfoFromResource(resource), IP2MBusDeviceInfo)
            info.ReadFromDevice(project.DevicePlatform.Device)

        Catch ex As Exception
            MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            Cursor.Current = Cursors.Default
        End Try

        surrogatePlatform = Model.Platforms.Platform.CreateSurrogateInstance(Of IP2MBusDiscoveryManager)(project.DevicePlatform, project.DevicePlatform.Device)

        '  Display selection form.
        Using selectPointForm As New MBusPointSelectionForm(surrogatePlatform)
            selectPointForm.MultipleSelect = False
            selectPointForm.Resource = resource
            selectPointForm.DeviceInfo = info
            ' Cancelling, or confirming with nothing selected, leaves the point unchanged; with
            ' MultipleSelect off, only the first selected object is used.
            If selectPointForm.ShowDialog <> DialogResult.OK OrElse selectPointForm.SelectedObjects.Count = 0 Then
                Return
            End If

            Try
                Cursor.Current = Cursors.WaitCursor
                Dim selectedPoint = CType(selectPointForm.SelectedObjects.Item(0), MBusPointInfo)
                ' EndUpdate runs in the Finally block, so the resource update is closed even if
                ' copying throws.
                Try
                    resource.BeginUpdate()
                    MBusPointHelper.CopyInfoToPoint(selectedPoint, point)
                Finally
                    resource.EndUpdate()
                End Try
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Using
    End Sub

#End Region

#Region "Private Members"
    ''' <summary>
    ''' Holds the points whose Index ValueChanged event this handler subscribed to; the HashSet
    ''' keeps each point only once.
    ''' </summary>
    Private m_RegisteredPoints As HashSet(Of IP2MBusPoint) = New HashSet(Of IP2MBusPoint)

#End Region

End Class
End Namespace
