Imports Braretix.Network.Data.Lon

Namespace Lon
    ''' <summary>
    ''' Dialog changing the format of a device data object (a network variable or configuration
    ''' property): the format list starts on its current format, and OK applies the chosen one.
    ''' </summary>
    Public Class ChangeFormat
        Inherits DrfFormatSelection

        Private m_DataEntity As ILonDataObject

        Public Property DataEntity() As ILonDataObject
            Get
                Return m_DataEntity
            End Get
            Set(ByVal value As ILonDataObject)
                m_DataEntity = value
                If value IsNot Nothing Then
                    Me.Text = "Change Format - " & value.Name
                    MaximumLength = value.MaxLength
                    SelectedFormat = value.Format
                End If
            End Set
        End Property

        Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
            ' A failed change keeps the dialog open, so another format can be chosen.
            If DialogResult = System.Windows.Forms.DialogResult.OK AndAlso m_DataEntity IsNot Nothing AndAlso SelectedFormat IsNot Nothing Then
                Try
                    m_DataEntity.ChangeFormat(SelectedFormat)
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    e.Cancel = True
                End Try
            End If
            MyBase.OnFormClosing(e)
        End Sub
    End Class
End Namespace
