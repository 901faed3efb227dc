Imports System.Runtime.InteropServices

''' <summary>The GFX program (038) as its users start it: Startup.GplApplicationRuntimeManager.Main under Mono.</summary>
Public Class GfxStartTests

    <Fact>
    Public Sub MainWindowStartsStaysOpenAndClosesCleanly()
        Dim log As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Braretix", "Gfx", "Logs", "gfx.log")
        If File.Exists(log) Then File.Delete(log)
        Dim info As New ProcessStartInfo("mono", """" & ProgramRun.Beside("RALNEZO.Gpl.UI.exe") & """") With {.UseShellExecute = False}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using machine As New TempFolder(), gfx = StartOnAMachineWithLonWorks(info, machine.Path)
            ' A failed start ends the process (an unhandled error or a refused start); the main window's loop keeps it running.
            Dim ended As Boolean = gfx.WaitForExit(20000)
            If Not ended Then X11.CloseWindow("Generic Vendor GPL Designer")
            Dim closed As Boolean = Not ended AndAlso gfx.WaitForExit(20000)
            If Not gfx.HasExited Then gfx.Kill()
            Assert.False(ended, "the program ended at start with exit code " & If(ended, gfx.ExitCode.ToString(), ""))
            Assert.True(closed, "closing the main window did not end the program")
            Assert.Equal(0, gfx.ExitCode)
        End Using
        ' Mono's settings have no previous version to upgrade from: that is logged; any other exception of the start or the close is a fault.
        Dim faults = File.ReadAllText(log).Split({"--- EXCEPTION --- "}, StringSplitOptions.None).Skip(1).Where(Function(e) Not e.Contains("Main.UpgradeSettings")).ToList()
        Assert.Empty(faults)
    End Sub

    ''' <summary>GFX reads its DRF catalogs from the LonWorks folder the machine's registry names (Mono keeps the registry in files).</summary>
    Private Shared Function StartOnAMachineWithLonWorks(info As ProcessStartInfo, machine As String) As Process
        Dim types = Directory.CreateDirectory(Path.Combine(machine, "LonWorks", "types")).FullName
        File.WriteAllText(Path.Combine(types, "STANDARD.typ"), "<TypeFile scope='0' programId='00:00:00:00:00:00:00:00'><NVTs><Type id='81' name='SNVT_lev_percent' type='SignedLong' size='2' /></NVTs></TypeFile>")
        Dim key = Directory.CreateDirectory(Path.Combine(machine, "registry", "LocalMachine", "software", "lonworks")).FullName
        File.WriteAllText(Path.Combine(key, "values.xml"), "<values><value name='LonWorks Path' type='string'>" & Path.Combine(machine, "LonWorks") & "</value></values>")
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(machine, "registry")
        Return Process.Start(info)
    End Function

    ''' <summary>Sends the window manager's close request (WM_DELETE_WINDOW) to a top-level window, as a close box does.</summary>
    Private NotInheritable Class X11
        <DllImport("libX11.so.6")> Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XDefaultRootWindow(display As IntPtr) As IntPtr
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XQueryTree(display As IntPtr, w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XFetchName(display As IntPtr, w As IntPtr, ByRef name As IntPtr) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XInternAtom(display As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XSendEvent(display As IntPtr, w As IntPtr, propagate As Boolean, mask As IntPtr, ByRef e As ClientMessage) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XCloseDisplay(display As IntPtr) As Integer
        End Function

        <StructLayout(LayoutKind.Explicit, Size:=192)>
        Private Structure ClientMessage
            <FieldOffset(0)> Public Type As Integer
            <FieldOffset(32)> Public Window As IntPtr
            <FieldOffset(40)> Public MessageType As IntPtr
            <FieldOffset(48)> Public Format As Integer
            <FieldOffset(56)> Public Data0 As IntPtr
        End Structure

        Private Shared Function Children(display As IntPtr, w As IntPtr) As IntPtr()
            Dim root, parent, list As IntPtr, count As Integer
            XQueryTree(display, w, root, parent, list, count)
            Dim result(count - 1) As IntPtr
            If count > 0 Then Marshal.Copy(list, result, 0, count)
            Return result
        End Function

        Public Shared Sub CloseWindow(title As String)
            Dim display = XOpenDisplay(IntPtr.Zero)
            For Each w In Children(display, XDefaultRootWindow(display))
                Dim name As IntPtr
                If XFetchName(display, w, name) = 0 OrElse Marshal.PtrToStringAnsi(name) <> title Then Continue For
                ' Mono's forms take the request on the client window inside the top-level one.
                Dim message As New ClientMessage With {.Type = 33, .Format = 32, .Window = Children(display, w)(0),
                    .MessageType = XInternAtom(display, "WM_PROTOCOLS", False), .Data0 = XInternAtom(display, "WM_DELETE_WINDOW", False)}
                XSendEvent(display, message.Window, False, IntPtr.Zero, message)
            Next
            XCloseDisplay(display)
        End Sub
    End Class

End Class
