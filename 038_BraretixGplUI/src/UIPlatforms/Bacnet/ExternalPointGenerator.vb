Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace UIPlatforms.Bacnet
Public Class ExternalPointGenerator

    Private m_Application As GplApplication
    ''' <summary>
    ''' The caller must fill this list before the dialog is shown, because Load reads its count to
    ''' choose the layout.
    ''' </summary>
    Private m_PointsToDuplicate As New List(Of BacnetExternalPointResource)

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public ReadOnly Property PointsToDuplicate As List(Of BacnetExternalPointResource)
        Get
            Return m_PointsToDuplicate
        End Get
    End Property

    Private Sub HardwareOutputConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        'The dialog hides the BACnet object increment step when more than one point is being duplicated.

        If m_PointsToDuplicate.Count > 1 Then

            GroupBox2.Visible = False

            'For good measure, the dialog needs to be resized when such a scenario takes place. The typical dialogs exhibit
            'both increment steps.

            Label5.Top = Label5.Top - 72
            nudCopies.Top = nudCopies.Top - 72
            Me.Height = Me.Height - 72

        End If

        ' Points are handled in ascending Index order, so each copy's position is worked out from
        ' a sorted list.
        m_PointsToDuplicate.Sort(AddressOf OnSortPointsToDuplicate)

    End Sub

    Private Function OnSortPointsToDuplicate(ByVal point1 As BacnetExternalPointResource, ByVal point2 As BacnetExternalPointResource) As Integer

        Return Comparer.Default.Compare(point1.Index, point2.Index)

    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        GeneratePoints()

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub GeneratePoints()

        'The code strives to be "simple". That is the reason why it is not optimized as it could be.

        Dim DeviceIncrementSteps() As Integer = New Integer(m_PointsToDuplicate.Count - 1) {}
        Dim ObjectIncrementSteps() As Integer = New Integer(m_PointsToDuplicate.Count - 1) {}
        Dim CurrentPoint As BacnetExternalPointResource

        'Preset started values

        For i As Integer = 0 To m_PointsToDuplicate.Count - 1

            DeviceIncrementSteps(i) = CInt(m_PointsToDuplicate(i).DeviceID.Value)
            ObjectIncrementSteps(i) = CInt(m_PointsToDuplicate(i).ObjectID.Value)

        Next

        For cl As Integer = 0 To CInt(nudCopies.Value - 1)

            For i As Integer = 0 To m_PointsToDuplicate.Count - 1

                ' The steps add up per copy, so copy n gets the original value plus n times the
                ' step. For example, DeviceID 100 with step 5 and 3 copies gives 105, 110 and 115.
                DeviceIncrementSteps(i) = CInt(DeviceIncrementSteps(i) + nudDeviceIncrementStep.Value)
                ' This step still applies when its group is hidden, and the designer leaves it at
                ' 0.
                ObjectIncrementSteps(i) = CInt(ObjectIncrementSteps(i) + nudObjectIncrementStep.Value)
                CurrentPoint = m_PointsToDuplicate(i)

                'Create and initialize the new point

                CurrentPoint = CType(Application.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetExternalPointResource), Nothing, String.Empty, False, 0, CurrentPoint.Index + cl + 1), BacnetExternalPointResource)
                CurrentPoint.Name = m_PointsToDuplicate(i).Name

                ' The IDs are set after CopyTo, so the stepped values are the ones that stay.
                m_PointsToDuplicate(i).CopyTo(CurrentPoint)

                CurrentPoint.BindingType.Value = ExternalPointBindingType.BACnetPointValue
                CurrentPoint.DeviceID.Value = DeviceIncrementSteps(i)
                CurrentPoint.ObjectID.Value = ObjectIncrementSteps(i)
                CurrentPoint.PropertyID.Value = m_PointsToDuplicate(i).PropertyID.Value
                ' A copy is active only when the original's binding type is not zero.
                CurrentPoint.Active = CType(m_PointsToDuplicate(i).BindingType.Value, UInteger) <> 0
                CurrentPoint.ConfigureDeviceAsync(Application.DevicePlatform)

            Next

        Next

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

End Class
End Namespace
