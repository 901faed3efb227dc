' Defines the contract for project metadata kept on a device: sizes, backup and compilation
' stamps, and the calls that write this data to the device or read it back. The two Update helpers
' fill the date, user and computer name of one stamp through the subclass's setters, using the
' current local time, Environment.UserName and the machine name. They do not write to the device
' themselves.
Namespace Platforms
    Public MustInherit Class ProjectInformation
        Public MustOverride ReadOnly Property TotalSize() As Integer

        Public MustOverride Property ProjectSize() As Integer

        Public MustOverride Property BackupDate() As DateTime
        Public MustOverride Property BackupUser() As String
        Public MustOverride Property BackupComputerName() As String

        Public MustOverride Property CompilationDate() As DateTime
        Public MustOverride Property CompilationUser() As String
        Public MustOverride Property CompilationComputerName() As String

        Public MustOverride Sub WriteToDevice(ByVal project As Project)
        Public MustOverride Sub ReadFromDevice()
        Public MustOverride Sub UpdateProjectSize()

        Protected Sub New()
        End Sub

        Public Sub UpdateCompilationInformation()
            CompilationDate = Date.Now
            CompilationUser = Environment.UserName
            CompilationComputerName = My.Computer.Name
        End Sub


        Public Sub UpdateBackupInformation()
            BackupDate = Date.Now
            BackupUser = Environment.UserName
            BackupComputerName = My.Computer.Name
        End Sub
    End Class
End Namespace
