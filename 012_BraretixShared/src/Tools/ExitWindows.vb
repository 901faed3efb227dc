Namespace Tools
    ''' <summary>
    ''' This class provides some operations allowing to control the workstation.<br/>(I.e. the means to log off, 
    ''' restart or shut down a computer.)
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class ExitWindows

#Region "Imports "

#Region "Structures "

        'The LUID structure contains a 64-bit value to hold the LUID.
        Private Structure LUID
            ''' <summary>
            ''' Two 32-bit halves laid out in this order form the 64-bit LUID that
            ''' LookupPrivilegeValue fills.
            ''' </summary>
            Public LowPart As Integer
            Public HighPart As Integer
        End Structure
        ''' <summary>
        ''' Holds exactly one privilege. PrivilegeCount must stay 1 because only one LUID and
        ''' attributes pair follows it.
        ''' </summary>
        Private Structure TokenPrivileges
            Public PrivilegeCount As Integer
            Public Privileges As LUID
            Public Attributes As Integer
        End Structure
#End Region

#Region "Fields "

        ''' <summary>
        ''' EwxForce is combined with one action by Or. A forced restart passes 2 Or 4 = 6, and a
        ''' forced logoff passes 0 Or 4 = 4.
        ''' </summary>
        Private Const EwxForce As Integer = 4
        Private Const EwxShutdown As Integer = &H1
        Private Const EwxRestart As Integer = &H2
        Private Const EwxLogoff As Integer = 0

        'This function returns the current process's handle.
        Private Declare Function GetCurrentProcess Lib "kernel32" () As IntPtr

        'This function closes an open object handle.
        Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Integer

        'This function receives the processes handle and returns the process's current token.
        Private Declare Function OpenProcessToken Lib "advapi32" (ByVal ProcessHandle As IntPtr, _
                                                                  ByVal DesiredAccess As Integer, _
                                                                  ByRef TokenHandle As IntPtr) As Integer

        'retrieves the LUID value for the specified privilege name.
        Private Declare Function LookupPrivilegeValue Lib "advapi32" Alias "LookupPrivilegeValueA" ( _
            ByVal lpSystemName As String, ByVal lpName As String, ByRef lpLuid As LUID) As Integer

        ' This function enables/disables privileges for a process enabling(disabling the shutdown. 
        ' At this stage the privilege already determines that it should be enabled or disabled.
        Private Declare Function AdjustTokenPrivileges Lib "advapi32" ( _
            ByVal TokenHandle As IntPtr, ByVal DisableAllPrivileges As Integer, _
            ByRef NewState As TokenPrivileges, ByVal BufferLength As Integer, _
            ByRef PreviousState As TokenPrivileges, ByRef ReturnLength As Integer) As Integer

        'This function is used to close Windows.
        Private Declare Function ExitWindowsEx Lib "user32" (ByVal uFlags As Integer, _
                                                             ByVal dwReserved As Integer) As Integer

#End Region

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Do not allow instance creation for this static class.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub New()
            ' Do nothing.
        End Sub

#End Region

#Region "Public methods"

        ''' <summary>
        ''' Each public method maps to one action constant and passes the force choice through
        ''' unchanged.
        ''' </summary>
        Public Shared Sub Logoff(ByVal forceLogoff As Boolean)
            ' Logoff.
            DoExitWindows(EwxLogoff, forceLogoff)
        End Sub

        Public Shared Sub Restart(ByVal forceRestart As Boolean)
            ' Reboot the computer.
            DoExitWindows(EwxRestart, forceRestart)
        End Sub

        Public Shared Sub Shutdown(ByVal forceShutdown As Boolean)
            ' Shutdown the computer.
            DoExitWindows(EwxShutdown, forceShutdown)
        End Sub

#End Region

#Region "Private methods"

        ''' <summary>
        ''' This method essentially calls the ExitWindowsEx function.
        ''' </summary>
        ''' <param name="ewxAction">The type of shutdown to perform(EwxLogoff, EwxRestart, or EwxShutdown).
        ''' </param>
        ''' <param name="forceExitWindows">True to force the user applications to close, false to let the applications
        ''' prompt the user to save the data before closing.</param>
        ''' <remarks></remarks>
        Private Shared Sub DoExitWindows(ByVal ewxAction As Integer, ByVal forceExitWindows As Boolean)
            Dim tldpWithoutChange As TokenPrivileges
            Dim intBufNeeded As Integer

            ' Shutdown and restart need the shutdown privilege enabled in the process token before
            ' ExitWindowsEx is called, so this block must run first. It runs only on NT-family
            ' platforms.
            If (Environment.OSVersion.Platform = PlatformID.Win32NT) Then
                'first retrieve the process's handle and open the token for that process

                Dim tokenHandle As IntPtr
                Dim processHandle As IntPtr
                processHandle = GetCurrentProcess()

                OpenProcessToken(processHandle, _
                                 &H20 Or &H8, _
                                 tokenHandle)
                ' now lookup the duty(shutdown) name

                Dim luidDuty As LUID
                LookupPrivilegeValue("", "SeShutdownPrivilege", luidDuty)

                'enable the shutdown privilege
                Dim tldp As TokenPrivileges
                tldp.PrivilegeCount = 1
                tldp.Privileges = luidDuty
                tldp.Attributes = &H2I

                ' Enables the privilege for this process only. The previous state goes to
                ' tldpWithoutChange, whose size is passed as the buffer length.
                AdjustTokenPrivileges(tokenHandle, _
                                      False, _
                                      tldp, _
                                      System.Runtime.InteropServices.Marshal.SizeOf(tldpWithoutChange), _
                                      tldpWithoutChange, _
                                      intBufNeeded)
                If tokenHandle <> IntPtr.Zero Then
                    CloseHandle(tokenHandle)
                End If
            End If

            ' Without EwxForce, applications can ask the user to save first. With it, they are
            ' closed without that chance.
            If forceExitWindows Then
                ExitWindowsEx(ewxAction Or EwxForce, &HFFFFI)
            Else
                ExitWindowsEx(ewxAction, &HFFFFI)
            End If
        End Sub

#End Region

    End Class
End Namespace
