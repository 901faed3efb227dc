''' <summary>
''' Runs the application and returns its code as the process exit code.
''' </summary>
Module Main

    <STAThread>
    Public Sub Main()
        Dim application = New XmlDrfBuilderApplication
        application.Run()
        Environment.ExitCode = application.ReturnCode
    End Sub
End Module
