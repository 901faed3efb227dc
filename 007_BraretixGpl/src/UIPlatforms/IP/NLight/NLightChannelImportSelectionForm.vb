' Sets up the selection dialog's title and three columns over NLightChannelInfo items. The channel
' column shows each item's ToString through a callback binding, while label and unique id bind to
' members by name. ImportWorker is only stored here for the code that opens the form.
Imports Braretix.Gpl.Model.Configuration.IP.NLight.Import
Imports Braretix.Gpl.Network.Data.NLight
Imports Braretix.Network.Win

Namespace UIPlatforms.IP.NLight

    ''' <summary>
    ''' Lists the nLight channels read from the device for the user to pick the ones to import.
    ''' </summary>
    Public Class NLightChannelImportSelectionForm
        Inherits ObjectSelectionForm

        Private m_ImportWorker As NLightImportWorker

        ''' <summary>
        ''' The worker the chosen channels are imported through.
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
            Text = "Select nLight Channels"
            Dim channelColumn As New ObjectSelectionColumnDefinition("channel") With {
                .Text = "Channel",
                .PreferedWidth = 200
            }
            ' A callback binding is needed because the channel text comes from ToString, not from
            ' a single member.
            channelColumn.BindingInfos.Add(New ObjectSelectionColumnCallbackBindingInfo(GetType(NLightChannelInfo), Function(info) info.ToString()))
            ColumnDefinitions.Add(channelColumn)
            AddColumn("label", "Label", NameOf(NLightChannelInfo.Label))
            AddColumn("uniqueId", "Unique Id", NameOf(NLightChannelInfo.UniqueId))
        End Sub

        ''' <summary>
        ''' Member bindings go by name, and NameOf ties each name to a real member at compile time.
        ''' Every column made here gets the same preferred width of 100.
        ''' </summary>
        Private Sub AddColumn(key As String, text As String, memberName As String)
            Dim column As New ObjectSelectionColumnDefinition(key) With {
                .Text = text,
                .PreferedWidth = 100
            }
            column.BindingInfos.Add(New ObjectSelectionColumnMemberBindingInfo(GetType(NLightChannelInfo), memberName))
            ColumnDefinitions.Add(column)
        End Sub

    End Class

End Namespace
