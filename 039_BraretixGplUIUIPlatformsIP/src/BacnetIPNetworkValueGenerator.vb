' Presents a dialog that creates numbered copies of a set of BACnet IP network value resources. On
' load it checks whether the points use the local device, presets and possibly hides the device
' increment step, proposes a start number and sorts the points by Index. On OK, GeneratePoints
' creates one new resource per point per copy. Each new resource is copied from its original, has
' its device and object instances advanced by the steps on every copy, and is saved. Application
' must be set and PointsToDuplicate must hold at least one point before the form loads.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP

Public Class BacnetIPNetworkValueGenerator

    Private m_Application As GplApplication
    ''' <summary>
    ''' The caller fills this list through PointsToDuplicate. Load re-sorts it by Index, and that
    ''' order sets the order in which copies are created.
    ''' </summary>
    Private m_PointsToDuplicate As New List(Of BacnetIPNetworkValueResource)

    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public ReadOnly Property PointsToDuplicate As List(Of BacnetIPNetworkValueResource)
        Get
            Return m_PointsToDuplicate
        End Get
    End Property

    Private Sub HardwareOutputConfiguration_Load(sender As Object, e As EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        'Set defaults values
        Dim hasPointsUsingLocalDevice = False, hasPointsUsingRemoteDevice = False
        For Each IPNetworkValue As BacnetIPNetworkValueResource In Me.m_PointsToDuplicate
            If IPNetworkValue.IsUsingLocalDevice Then
                hasPointsUsingLocalDevice = True
            Else
                hasPointsUsingRemoteDevice = True
            End If
        Next

        ' When every point uses the local device, the device step is forced to 0 and hidden, and
        ' only the object instance advances.
        If True = (hasPointsUsingLocalDevice AndAlso Not hasPointsUsingRemoteDevice) Then
            Me.nudDeviceIncrementStep.Value = 0
            Me.nudObjectIncrementStep.Value = 1
            Me.nudDeviceIncrementStep.Visible = False
            Me.lblDeviceIncrementStep.Visible = False

            ' The hidden row's height is the gap between the two step controls. Every control in
            ' pnlBody moves up by that gap and the form shrinks by the same amount.
            Dim verticalShift As Integer = Me.nudObjectIncrementStep.Top - Me.nudDeviceIncrementStep.Top
            'Update vertical layout
            For Each ctrl As Control In Me.pnlBody.Controls
                ctrl.Top -= verticalShift
            Next
            Me.Height -= verticalShift
        ElseIf True = (hasPointsUsingLocalDevice AndAlso hasPointsUsingRemoteDevice) Then
            Me.nudDeviceIncrementStep.Value = 0
            Me.nudObjectIncrementStep.Value = 0
        Else
            Me.nudDeviceIncrementStep.Value = 1
            Me.nudObjectIncrementStep.Value = 0
        End If

        ' The type of the first point is used for the lookup, so the list must not be empty here.
        Me.nudStartNumber.Value = Me.Application.ProjectManager.Project.ResourceManager.GetFirstResourceIndex(Me.m_PointsToDuplicate(0).GetType, True) + 1

        Me.m_PointsToDuplicate.Sort(AddressOf Me.OnSortPointsToDuplicate)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.GeneratePoints()
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Function OnSortPointsToDuplicate(point1 As BacnetIPNetworkValueResource, point2 As BacnetIPNetworkValueResource) As Integer
        Return Comparer.Default.Compare(point1.Index, point2.Index)
    End Function

    Private Sub GeneratePoints()
        ' These are running counters per point. They carry over from copy to copy, so each copy
        ' adds its step to the previous copy's value.
        Dim deviceInstances(Me.m_PointsToDuplicate.Count - 1) As Integer, objectInstances(Me.m_PointsToDuplicate.Count - 1) As Integer

        For row As Integer = 0 To Me.m_PointsToDuplicate.Count - 1
            If Me.m_PointsToDuplicate(row).IsUsingLocalDevice Then
                If Me.nudDeviceIncrementStep.Value > 0 Then
                    ' Starting at -1 makes the first copy land on 0 when the device step is 1,
                    ' giving 0, 1, 2 and so on. With a step of 0 the value stays 0.
                    deviceInstances(row) = -1
                Else
                    deviceInstances(row) = 0
                End If
            Else
                deviceInstances(row) = Me.m_PointsToDuplicate(row).Target.Value.DeviceInstance.Value
            End If

            objectInstances(row) = Me.m_PointsToDuplicate(row).Target.Value.ObjectInstance.Value
        Next

        ' currentIndex is passed to CreateNextResource and goes up by one after each creation,
        ' beginning at the start number minus one.
        Dim currentIndex As Integer = CInt(Me.nudStartNumber.Value - 1)

        For copy As Integer = 0 To CInt(Me.nudCopies.Value - 1)
            For iPoint As Integer = 0 To Me.m_PointsToDuplicate.Count - 1
                Dim originalIPPoint As BacnetIPNetworkValueResource = Me.m_PointsToDuplicate(iPoint)
                Dim newIPPoint As BacnetIPNetworkValueResource

                ' Increments happen before the first copy is made, so with object instance 5 and
                ' step 1, three copies get 6, 7 and 8.
                deviceInstances(iPoint) += Me.nudDeviceIncrementStep.Value
                objectInstances(iPoint) += Me.nudObjectIncrementStep.Value

                newIPPoint = Me.Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetIPNetworkValueResource), Nothing, String.Empty, True, Nothing, currentIndex)
                currentIndex += 1

                originalIPPoint.CopyTo(newIPPoint)

                ' Whenever the device step is non-zero, write operations are turned into their
                ' matching read operations.
                If Me.nudDeviceIncrementStep.Value <> 0 Then
                    'Force local input for IP points if necessary
                    Select Case newIPPoint.Operation.Value
                        Case BacnetIPNetworkValueOperation.Write
                            newIPPoint.Operation.Value = BacnetIPNetworkValueOperation.Read
                        Case BacnetIPNetworkValueOperation.ToRemoteObject
                            newIPPoint.Operation.Value = BacnetIPNetworkValueOperation.FromRemoteDevice
                        Case BacnetIPNetworkValueOperation.WriteRemoteProperty
                            newIPPoint.Operation.Value = BacnetIPNetworkValueOperation.ReadRemoteProperty
                    End Select
                End If

                ' These values replace the instances that CopyTo just copied.
                newIPPoint.Target.Value.DeviceInstance.FastSetValue(deviceInstances(iPoint))
                newIPPoint.Target.Value.ObjectInstance.FastSetValue(objectInstances(iPoint))
                ' The property identifier is copied only when it is writable on the new point.
                If Not newIPPoint.Target.Value.PropertyIdentifier.IsReadOnly Then newIPPoint.Target.Value.PropertyIdentifier.Value = originalIPPoint.Target.Value.PropertyIdentifier.Value

                newIPPoint.Save()
            Next
        Next
    End Sub

End Class
