' Sets up the selection dialog's title and four columns (model, label, identifier, port), each
' bound by member name to NLightDeviceInfo items. ImportWorker is only held here for the code that
' shows the form.
Imports Braretix.Gpl.Model.Configuration.IP.NLight.Import
Imports Braretix.Gpl.Network.Data.NLight
Imports Braretix.Network.Win

Namespace UIPlatforms.IP.NLight

    ''' <summary>
    ''' Lists the nLight devices read from the device for the user to pick the ones to import.
    ''' </summary>
    Public Class NLightDeviceImportSelectionForm
        Inherits ObjectSelectionForm

        Private m_ImportWorker As NLightImportWorker

        ''' <summary>
        ''' The worker the chosen devices are imported through.
        ''' </summary>
        Public Property ImportWorker As NLightImportWorker
            Get
                Return m_ImportWorker
            End Get
            Set(value As NLightImportWorker)
                m_ImportWorker = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
            Text = "Select nLight Devices"
            ' NameOf ties each binding to a real NLightDeviceInfo member, so renaming a member
            ' changes or breaks compilation instead of leaving a stale string.
            AddColumn("model", "Model", NameOf(NLightDeviceInfo.Model))
            AddColumn("label", "Label", NameOf(NLightDeviceInfo.Label))
            AddColumn("identifier", "Identifier", NameOf(NLightDeviceInfo.Identifier))
            AddColumn("port", "Port", NameOf(NLightDeviceInfo.Port))
        End Sub

        ''' <summary>
        ''' Unlike the channel form, every column here is a plain member binding, and all of them
        ''' share the preferred width of 100.
        ''' </summary>
        Private Sub AddColumn(key As String, text As String, memberName As String)
            Dim column As New ObjectSelectionColumnDefinition(key) With {
                .Text = text,
                .PreferedWidth = 100
            }
            column.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(NLightDeviceInfo), memberName))
            ColumnDefinitions.Add(column)
        End Sub

    End Class

End Namespace
