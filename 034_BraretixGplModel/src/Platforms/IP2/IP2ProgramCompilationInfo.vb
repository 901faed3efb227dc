Imports Newtonsoft.Json.Linq

Namespace Platforms.IP2
    ''' <summary>
    ''' Represents the compilation information of a <see cref="IP2Program"/>.
    ''' </summary>
    Public Class IP2ProgramCompilationInfo

        ''' <summary>
        ''' Gets the date of the latest upload of the program.
        ''' </summary>
        Public ReadOnly Property UploadDate As Date

        ''' <summary>
        ''' Gets the username that uploaded the program.
        ''' </summary>
        Public ReadOnly Property UserName As String

        ''' <summary>
        ''' Gets the name of the computer that uploaded the program.
        ''' </summary>
        Public ReadOnly Property ComputerName As String

        ''' <summary>
        ''' Creates a new <see cref="IP2ProgramCompilationInfo"/> instance.
        ''' </summary>
        ''' <param name="programCompilationInfo">The JSON object that contains all the required information.</param>
        Public Sub New(programCompilationInfo As JObject)
            ' The value is used only when Json.NET already parsed "upload-date" as a Date. Text or
            ' a missing token leaves the default Date. ToLocalTime treats an unspecified kind as
            ' UTC.
            Dim uploadDateValue = TryCast(CType(programCompilationInfo, JToken).SelectToken("upload-date"), JValue)?.Value
            If TypeOf uploadDateValue Is Date Then
                Me.UploadDate = CDate(uploadDateValue).ToLocalTime()
            End If

            ' Missing tokens give Nothing. Non-string values are converted to text by CStr.
            Me.UserName = CStr(TryCast(CType(programCompilationInfo, JToken).SelectToken("sent-by.computer-user"), JValue)?.Value)
            Me.ComputerName = CStr(TryCast(CType(programCompilationInfo, JToken).SelectToken("sent-by.computer-name"), JValue)?.Value)
        End Sub

    End Class
End Namespace
