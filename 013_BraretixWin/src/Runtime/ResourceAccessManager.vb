Option Strict On
Option Explicit On

Imports System.Diagnostics
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Forms
Imports System.Windows.Forms


Namespace Runtime

    ''' <summary>
    ''' Marks a resource as taken by storing its key value in an attribute of the running instance,
    ''' named by AccessKeyName. Other instances are checked by reading the same attribute for their
    ''' process IDs.
    ''' </summary>
    Public Class ResourceAccessManager

        ' Access log
        Private m_Log As NLog.Logger = NLog.LogManager.GetLogger(Braretix.Win.Logging.LoggerNameProvider.ResourceAccessManager)

        ''' <summary>
        ''' Name of the instance attribute that holds the key value of the acquired resource.
        ''' </summary>
        Public AccessKeyName As String

        ''' <summary>
        ''' Used only in the prompt text and in log lines.
        ''' </summary>
        Public ResourceName As String


        ''' <summary>
        ''' Hidden so that every manager gets a resource name and an attribute name.
        ''' </summary>
        Private Sub New()

        End Sub


        Public Sub New(ByVal resourceName As String, ByVal keyName As String)

            Me.ResourceName = resourceName
            AccessKeyName = keyName

        End Sub


        ''' <summary>
        ''' Try to acquire the resource for the current application instance.
        ''' </summary>
        ''' <param name="accessKeyValue">The unique ID of the resource</param>
        ''' <returns>True if the resource is now available to the current application instance, 
        ''' false if it is already acquired by another instance and the access should be denied.</returns>
        Public Function AcquireResource(ByVal accessKeyValue As String,
                                        ByVal focusMode As InstanceFocusMode) As Boolean
            Dim success As Boolean = True

            ' A null or empty key value means no resource. Any key this instance held is cleared,
            ' and the call still returns True.
            If Not String.IsNullOrEmpty(accessKeyValue) Then
                success = Not IsResourceBusy(accessKeyValue, focusMode)

                ' The attribute is written only after the check passes, so a denied call leaves
                ' the key this instance held before.
                If success Then
                    InstanceInformation.Instance.SetInstanceAttribute(AccessKeyName, accessKeyValue)
                End If
            Else
                ReleaseResource()
            End If

            Return success
        End Function


        ''' <summary>
        ''' Release a resource so that it is freed from the current instance and
        ''' any other instance of the application cas acquire it.
        ''' </summary>
        Public Sub ReleaseResource()
            ' Only this instance's attribute is cleared. Claims held by other instances are
            ' untouched.
            InstanceInformation.Instance.SetInstanceAttribute(AccessKeyName, String.Empty)
        End Sub


        ''' <summary>
        ''' Indicates if the instance with the specified process ID is equal to the current instance.
        ''' </summary>
        Private Function IsMe(ByVal instancePid As Integer) As Boolean
            If instancePid = Process.GetCurrentProcess.Id Then
                Return True
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' Indicates if the resource is already used by another instance of the application.
        ''' </summary>
        ''' <param name="accessKeyValue">The ID of the resource</param>
        ''' <returns>true if the resource is already used by another application instance, 
        ''' false if that is not the case.</returns>
        Public Function IsResourceBusy(ByVal accessKeyValue As String,
                                       ByVal focusMode As InstanceFocusMode) As Boolean

            Dim isUsedByOtherInstance As Boolean = False

            ' The own process is skipped, so an instance never blocks itself on a key it already
            ' holds.
            For Each otherInstancePid As Integer In InstanceInformation.Instance.GetListOfApplicationInstancesProcessIds
                If IsMe(otherInstancePid) Then
                    Continue For
                End If

                ' Reset for each instance. It stays None unless UserFocus shows the prompt.
                Dim userResponse As DialogResult = DialogResult.None

                If Me.IsResourceUsedByOtherInstance(accessKeyValue, otherInstancePid) Then

                    If focusMode = InstanceFocusMode.UserFocus Then
                        Dim message As String = String.Format("{0} is already in use by another instance of {1} running on this computer.",
                                                              Me.ResourceName, ApplicationInformation.ApplicationName)

                        message &= Environment.NewLine & Environment.NewLine
                        message &= String.Format("Do you want to switch to that application?")

                        userResponse =
                            MessageBoxYesNoCustom.Show(message, ApplicationInformation.ApplicationName, MessageBoxIcon.Exclamation)
                    End If

                    ' AutoFocus switches without asking. ManualFocus neither asks nor switches, so
                    ' the loop falls through and reports the resource busy.
                    If userResponse = DialogResult.Yes Or focusMode = InstanceFocusMode.AutoFocus Then
                        ' The user has accepted to give focus to the other instance of the application
                        Try
                            WindowsUtils.FocusProcess(otherInstancePid)

                        Catch ex As System.ArgumentException
                            ' Focus not possible, maybe the instance hang or does not exist anymore

                            Dim errorMsg As String = String.Format("Other instance of {0} does not seem to be running.",
                                                                   ApplicationInformation.ApplicationName)

                            System.Windows.Forms.MessageBox.Show(errorMsg, ApplicationInformation.ApplicationName,
                                                                 MessageBoxButtons.OK, MessageBoxIcon.Information)

                            ' Since not possible to give focus to the other instance, then allow access
                            ' for the current
                            Exit For
                        End Try
                    End If

                    ' Only the custom dialog can produce Ignore. Any other answer, such as No,
                    ' falls through and denies access.
                    If userResponse = DialogResult.Ignore Then
                        ' The user allow more than one instance to access the resource
                        ' So, access is allowed
                        Exit For
                    End If

                    ' Other instance is using the resource
                    ' User has accepted to switch to other instance (or wants to focus automatically on the other instance)
                    isUsedByOtherInstance = True

                    ' No need to search further, the resource is used by another instance
                    Exit For
                End If
            Next otherInstancePid

            ' Only grants are logged here. Denials are logged in IsResourceUsedByOtherInstance.
            If Not isUsedByOtherInstance Then
                m_Log.Trace("{0} {1}={2} access granted to {3} (PID:{4})", Me.ResourceName, Me.AccessKeyName, accessKeyValue,
                               ApplicationInformation.ApplicationName, Process.GetCurrentProcess.Id)
            End If

            ' True means the caller must not take the resource. AcquireResource negates this
            ' result.
            Return isUsedByOtherInstance
        End Function

        '''<summary>
        ''' Returns true if the given instance of the application
        ''' use a resource, i.e. the given access key.
        ''' </summary>
        ''' <param name="accessKeyValue">The unique ID of the resource.</param>
        ''' <param name="otherInstancePid">The process Id of an instance of the application.</param>
        ''' <returns>True if the resource is currently acquired by an instance of the application.</returns>
        Private Function IsResourceUsedByOtherInstance(ByVal accessKeyValue As String, ByVal otherInstancePid As Integer) As Boolean
            Dim otherAcquired As Boolean = False

            Dim otherInstanceKeyValue As String = Nothing

            Try
                otherInstanceKeyValue = InstanceInformation.Instance.GetInstanceAttribute(Me.AccessKeyName, otherInstancePid)

            Catch ex As InstanceInformationException
                ' Access key for that instance is already not anymore, so instance no more uses the resource

            Finally
                ' This runs in Finally so it also runs when reading the attribute failed. The
                ' value then stays Nothing and never equals a non-empty key. The comparison
                ' ignores case, so "ABC" and "abc" are the same resource.
                If String.Equals(otherInstanceKeyValue, accessKeyValue, StringComparison.InvariantCultureIgnoreCase) Then
                    otherAcquired = True
                    ' {3} is the other instance's process ID and {4} is this process's ID.
                    m_Log.Trace("{0} {1}={2} access denied, already in use by {3} (PID:{4})",
                                   Me.ResourceName, Me.AccessKeyName, accessKeyValue, otherInstancePid, Process.GetCurrentProcess.Id)
                End If

            End Try

            Return otherAcquired
        End Function

#Region "Resources"

        ''' <summary>
        ''' Note that Resource image is allowed only in the Win project.
        ''' </summary>
        ''' <param name="name">Name of the image without extension (type et.)</param>
        ''' <returns>Image, DO NOT DISPOSE</returns>
        Public Shared Function GetResourceImage(ByVal name As String) As Object
            Return ResourceObjectStore.GetResourceObject(name, "Braretix.Win.Resources", My.Resources.ResourceManager, True)
        End Function

#End Region

        ''' <summary>
        ''' AutoFocus switches to the holding instance, UserFocus asks first, and ManualFocus does
        ''' neither. All three deny access unless the user answers Ignore or focusing fails.
        ''' </summary>
        Public Enum InstanceFocusMode As Integer
            AutoFocus = 0
            UserFocus = 1
            ManualFocus = 2
            Transient = 3
        End Enum

    End Class


End Namespace
