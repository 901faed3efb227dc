Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.Common

Namespace UIPlatforms.ShortStack
''' <summary>
''' Dialog for choosing which enumeration members a scene's filter shows. It writes the chosen bits
''' and a readable summary back to the scene.
''' </summary>
Public Class SmartVueEnumerationFilterConfiguration

    Dim m_Scene As SmartVueScene  ' The corresponding scene to configure

    Public Property Scene() As SmartVueScene
        Get
            Return m_Scene
        End Get
        Set(value As SmartVueScene)
            m_Scene = value
            ' Scene must be set before the form loads, because Load reads m_Scene without a null
            ' check.
            Me.SmartVueEnumerationFilterConfigurator1.Scene = value

        End Set
    End Property

    Private Sub SmartVueEnumerationFilterConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim iCount As Integer
        Dim iIndex As Integer
        'Save Current filter configuration in filter end member for ComSensor filter in scene configurator tab
        Me.SmartVueEnumerationFilterConfigurator1.pnlAvailabilityFilter.Save()
        ' Bits past the end of the list are skipped, so a stored selection longer than the member
        ' list cannot index outside clbMembers.
        iCount = Me.SmartVueEnumerationFilterConfigurator1.clbMembers.Items.Count
        For iIndex = 0 To m_Scene.EnumerationFilterSelection.Value.Bits.Count - 1
            If m_Scene.EnumerationFilterSelection.Value.Bits(iIndex).Value AndAlso iIndex < iCount Then
                ' This only checks items; it never unchecks one the configurator already checked.
                Me.SmartVueEnumerationFilterConfigurator1.clbMembers.SetItemCheckState(iIndex, CheckState.Checked)
            End If
        Next iIndex

    End Sub

    Private Sub SmartVueEnumerationFilterConfiguration_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' This runs on every close, OK included, after SaveFilterConfiguration has already called
        ' Save.
        Me.SmartVueEnumerationFilterConfigurator1.pnlAvailabilityFilter.Cancel()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' While the panel reports an error, the dialog stays open and DialogResult is left unset.
        If Not Me.SmartVueEnumerationFilterConfigurator1.pnlAvailabilityFilter.IsInError Then
            'Save Filter Configuration
            Me.SaveFilterConfiguration()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SaveFilterConfiguration()
        Dim sEnumerationFilterText As String

        'Save Current filter configuration in filter end member for ComSensor filter in scene configurator tab
        Me.SmartVueEnumerationFilterConfigurator1.pnlAvailabilityFilter.Save()
        If m_Scene.EnableEnumerationFilter.Value Then
            ' The non-static branch takes the register's name as the text and throws if
            ' FilterRegister is not a SmartVueRegister.
            If m_Scene.IsStaticEnumerationFilter.Value Then

                ' Clearing all bits first means only checked members end up True, because
                ' unchecked ones are never written. Bit positions are list positions, so member
                ' order must match bit order.
                m_Scene.EnumerationFilterSelection.Value.Reset()
                sEnumerationFilterText = String.Empty
                ' With "A" and "C" checked the text becomes "A;C". With nothing checked, every bit
                ' is cleared and the text is empty.
                For Each iIndex As Integer In Me.SmartVueEnumerationFilterConfigurator1.clbMembers.CheckedIndices
                    'to set text description for enumeration filter
                    If String.IsNullOrEmpty(sEnumerationFilterText) Then
                        sEnumerationFilterText = CStr(Me.SmartVueEnumerationFilterConfigurator1.clbMembers.Items(iIndex))
                    Else
                        sEnumerationFilterText &= ";" & Me.SmartVueEnumerationFilterConfigurator1.clbMembers.Items(iIndex)
                    End If
                    'to set value of enumeration filter to true
                    m_Scene.EnumerationFilterSelection.Value.Bits(iIndex).Value = True
                Next
                'to save enumeration filter
                m_Scene.EnumerationFilterSelection.Save()
                'to set text description for enumeration filter
                m_Scene.TextFilter.Value = sEnumerationFilterText
            Else
                'to set the name of the register as filter text
                m_Scene.TextFilter.Value = CType(m_Scene.FilterRegister.Value, SmartVueRegister).Name.Value
            End If
        Else
            'to set filter text as No Filters
            m_Scene.TextFilter.Value = "No Filters"
        End If

    End Sub
End Class
End Namespace
