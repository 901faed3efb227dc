' Event data carrying the import request that raised the event, so handlers can read its project,
' objects and result.
Namespace Model.Configuration.IP.NLight.Import
    Public Class NLightImportRequestEventArgs
        Inherits EventArgs

        Private ReadOnly m_Request As INLightImportRequest

        Public ReadOnly Property Request As INLightImportRequest
            Get
                Return m_Request
            End Get
        End Property

        Public Sub New(request As INLightImportRequest)
            m_Request = request
        End Sub

    End Class
End Namespace
