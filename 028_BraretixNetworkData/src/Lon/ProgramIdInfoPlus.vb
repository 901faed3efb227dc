Namespace Lon

    ''' <summary>
    ''' A program id served by a device plug-in, with the device template made for it and the
    ''' external interface (XIF) file the template is made from, as found on this computer.
    ''' </summary>
    Public Class ProgramIdInfoPlus
        Inherits ProgramIdInfo

        Public Property DeviceTemplateName As String
        Public Property ExternalInterfaceFile As String
        Public Property ExternalInterfaceFileNotFound As Boolean
        Public Property ExternalInterfaceBinaryFileLoaded As Boolean
        ''' <summary>The answer to "update the template from a more recent XIF?" for this program id.</summary>
        Public Property UpdateTemplateQuestionResult As New Lns.QuestionArgs

        Public Sub New(programId As String)
            MyBase.New(programId)
        End Sub

    End Class

End Namespace
