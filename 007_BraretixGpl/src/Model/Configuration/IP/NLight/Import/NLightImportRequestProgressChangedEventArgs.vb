' Progress event data that adds the reported state and a percentage computed from the request's
' current result counts.
Namespace Model.Configuration.IP.NLight.Import
    Public Class NLightImportRequestProgressChangedEventArgs
        Inherits NLightImportRequestEventArgs

        Private ReadOnly m_ProgressState As NLightImportProgressState

        Public ReadOnly Property ProgressState As NLightImportProgressState
            Get
                Return m_ProgressState
            End Get
        End Property

        ''' <summary>
        ''' Counts objects processed so far, either way, against the total. Example: 3 imported and
        ''' 1 not imported of 8 gives 4 / 8 * 100 = 50. An empty object list returns 0 so there is
        ''' no division by zero.
        ''' </summary>
        Public ReadOnly Property ProgressPercentage As Integer
            Get
                If Request.ObjectsToImport.Count() = 0 Then
                    Return 0
                Else
                    Return CInt((Request.Result.ImportedObjects.Count() + Request.Result.NotImportedObjects.Count()) / Request.ObjectsToImport.Count() * 100)
                End If

            End Get
        End Property

        Public Sub New(request As INLightImportRequest, progressState As NLightImportProgressState)
            MyBase.New(request)
            m_ProgressState = progressState
        End Sub


    End Class
End Namespace
