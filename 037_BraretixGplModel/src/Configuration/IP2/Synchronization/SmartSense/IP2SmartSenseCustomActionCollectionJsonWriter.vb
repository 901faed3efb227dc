Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
    ''' <summary>
    ''' The json writer for the collection of custom actions
    ''' </summary>
    Public Class IP2SmartSenseCustomActionCollectionJsonWriter
        Inherits GenericCollectionJsonWriter(Of SmartSenseCustomAction)

#Region "Constructors"
        ''' <summary>
        ''' Initializes a new instance of the <see cref="IP2SmartSenseCustomActionCollectionJsonWriter"/> class
        ''' </summary>
        Public Sub New()
            ' The custom actions are written under "custom-actions" as a JSON array.
            MyBase.New("custom-actions", JsonCollectionRepresentation.AsArray)
        End Sub
#End Region

    End Class

End Namespace
