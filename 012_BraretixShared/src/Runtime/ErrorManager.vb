' Routes errors and messages either to NLog or to a list of registered loggers. The shared
' constructor hooks the app domain's unhandled-exception event and the Windows Forms
' thread-exception event, so uncaught errors take the same route as explicit LogError calls. Every
' public logging overload funnels into InternalLogError or InternalLogMessage, which drop
' everything while Enabled is False, then take the NLog path when UseNLog is set or else call each
' matching registered logger. Registration calls and the logging snapshot share one lock on the
' ErrorManager type, and an exception thrown by a logger is swallowed without stopping the rest.
Imports log = NLog
Imports System.Linq
Imports System.AppDomain
Imports System.Threading
Imports System.Windows.Forms

Imports Braretix.Shared.Logging

Namespace Runtime

  ''' <summary>
  ''' Represents the engine that is charged to log errors in the application.
  ''' </summary>
  ''' <remarks></remarks>
  Public NotInheritable Class ErrorManager

#Region " Fields "

    ''' <summary>
    ''' Guards Initialize so the global exception handlers are attached only once.
    ''' </summary>
    Private Shared m_Initialized As Boolean

    ''' <summary>
    ''' Holds at most one logger per concrete type, because RegisterLogger reuses an existing
    ''' instance of the same type.
    ''' </summary>
    Private Shared m_Loggers As List(Of ILogger) = New List(Of ILogger)

    ''' <summary>
    ''' Turned on by Initialize, so logging is enabled from first use until Enabled is set to False.
    ''' </summary>
    Private Shared m_Enabled As Boolean

#End Region

#Region " Methods "

#Region " Properties "

    Public Shared Property Enabled() As Boolean
      Get
        Return m_Enabled
      End Get
      Set(ByVal value As Boolean)
        m_Enabled = value
      End Set
    End Property

    ''' <summary>
    ''' When True, every error and message goes to NLog, registered loggers are bypassed,
    ''' RegisterLogger does nothing and GetLogger throws.
    ''' </summary>
    Public Shared Property UseNLog As Boolean

#End Region

    ''' <summary>
    ''' Runs before any shared member is used, so touching ErrorManager is enough to start catching
    ''' unhandled exceptions.
    ''' </summary>
    Shared Sub New()
      Initialize()
    End Sub

    Private Sub New()
      ' Nothing to do.
    End Sub

    Private Shared Sub Initialize()
      If m_Initialized Then
        Return
      End If

      m_Initialized = True
      m_Enabled = True

      AddHandler CurrentDomain.UnhandledException, New UnhandledExceptionEventHandler(AddressOf OnUnhandledException)
      AddHandler System.Windows.Forms.Application.ThreadException, New ThreadExceptionEventHandler(AddressOf OnThreadException)
    End Sub

    Public Const IsUnhandledNLogPropertyName As String = "isUnhandled"
    Public Const IsTerminatingNLogPropertyName As String = "isTerminating"
    Public Const IsBackgroundOnlyNLogPropertyName As String = "isBackgroundOnly"
    Public Const ErrorManagerLogger As String = "ErrorManager:"

#Region " Logging Methods "

#Region " Register Logger "

    Public Shared Sub RegisterLogger(ByVal loggerType As Type)
      SyncLock GetType(ErrorManager)
        If UseNLog Then Exit Sub

        Dim logger As ILogger = GetLoggerFromType(loggerType)

        ' A new instance is created (needing a public parameterless constructor) only when none of
        ' that exact type exists and the type implements ILogger; an existing one is just
        ' re-enabled, and any other type is ignored.
        If logger Is Nothing And GetType(ILogger).IsAssignableFrom(loggerType) Then
          logger = DirectCast(Activator.CreateInstance(loggerType), ILogger)
          logger.Enabled = True
          m_Loggers.Add(logger)
        ElseIf logger IsNot Nothing Then
          logger.Enabled = True
        End If
      End SyncLock
    End Sub

    Public Shared Sub UnRegisterLogger(ByVal loggerType As Type)
      SyncLock GetType(ErrorManager)
        Dim logger As ILogger = GetLoggerFromType(loggerType)

        If logger IsNot Nothing Then
          m_Loggers.Remove(logger)
        End If
      End SyncLock
    End Sub

    Public Shared Sub EnableLogger(ByVal loggerType As Type)
      SyncLock GetType(ErrorManager)
        Dim logger As ILogger = GetLoggerFromType(loggerType)

        If logger IsNot Nothing Then
          logger.Enabled = True
        End If
      End SyncLock
    End Sub

    Public Shared Sub DisableLogger(ByVal loggerType As Type)
      SyncLock GetType(ErrorManager)
        Dim logger As ILogger = GetLoggerFromType(loggerType)

        If logger IsNot Nothing Then
          logger.Enabled = False
        End If
      End SyncLock
    End Sub

    Public Shared Function IsTypeRegistered(ByVal loggerType As Type) As Boolean
      SyncLock GetType(ErrorManager)
        Return GetLoggerFromType(loggerType) IsNot Nothing
      End SyncLock
    End Function

    ''' <summary>
    ''' Matches the exact runtime type, so a subclass of loggerType is not found; returns Nothing
    ''' when no logger matches.
    ''' </summary>
    Public Shared Function GetLoggerFromType(ByVal loggerType As Type) As ILogger
      For Each logger As ILogger In m_Loggers
        If logger.GetType() Is loggerType Then
          Return logger
        End If
      Next

      Return Nothing
    End Function

    Public Shared Function GetLogger(Of T As ILogger)() As T
      If UseNLog Then
        Throw New NotSupportedException("Getting logger in NLog context is not valid. Use NLog configuration file instead.")
      End If

      For Each logger As ILogger In m_Loggers
        If logger.GetType() Is GetType(T) Then
          Return DirectCast(logger, T)
        End If
      Next

      Return Nothing
    End Function

#End Region

#Region " LogError "

    Public Shared Sub LogError(ByVal ex As System.Exception)
      LogError(ex, False)
    End Sub

    Public Shared Sub LogError(ByVal ex As System.Exception, ByVal isTerminating As Boolean)
      ' Arguments to InternalLogError are in the order isUnhandled, isTerminating, backgroundOnly,
      ' extraMessage.
      InternalLogError(ex, False, isTerminating, False, String.Empty)
    End Sub

    Public Shared Sub LogError(ByVal ex As System.Exception, ByVal extraMessage As String)
      InternalLogError(ex, False, False, False, extraMessage)
    End Sub

    Public Shared Sub LogErrorBackgroundOnly(ByVal ex As System.Exception)
      LogErrorBackgroundOnly(ex, False)
    End Sub

    Public Shared Sub LogErrorBackgroundOnly(ByVal ex As System.Exception, ByVal extraMessage As String)
      InternalLogError(ex, False, False, True, extraMessage)
    End Sub

    Public Shared Sub LogErrorBackgroundOnly(ByVal ex As System.Exception, ByVal isTerminating As Boolean)
      InternalLogError(ex, False, isTerminating, True, String.Empty)
    End Sub

    Public Shared Sub LogMessage(ByVal message As String, ByVal title As String, ByVal severity As MessageSeverity)
      InternalLogMessage(message, title, severity, False)
    End Sub

    Public Shared Sub LogMessageBackgroundOnly(ByVal message As String, ByVal title As String, ByVal severity As MessageSeverity)
      InternalLogMessage(message, title, severity, True)
    End Sub

    Public Shared Sub ReportUnhandledException(ByVal ex As Exception)
      InternalLogError(ex, True, False, False, String.Empty)
    End Sub

    Public Shared Sub ReportUnhandledExceptionBackgroundOnly(ByVal ex As Exception)
      InternalLogError(ex, True, False, True, String.Empty)
    End Sub

    Private Shared Sub OnUnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
      ' The termination flag comes from the runtime's own event.
      InternalLogError(DirectCast(e.ExceptionObject, Exception), True, e.IsTerminating, False, String.Empty)
    End Sub

    Private Shared Sub OnThreadException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
      ' Windows Forms thread exceptions are reported as unhandled but not terminating.
      ReportUnhandledException(e.Exception)
    End Sub

    Private Shared Sub InternalLogError(ByVal exceptionToLog As Exception, ByVal isUnhandled As Boolean, ByVal isTerminating As Boolean, ByVal backgroundOnly As Boolean, ByVal extraMessage As String)
      If Not m_Enabled Then Return

      If UseNLog Then
        Dim logEvent As New log.LogEventInfo() With { _
         .Level = log.LogLevel.Error, _
         .Exception = exceptionToLog, _
         .Message = exceptionToLog.Message _
        }

        If Not String.IsNullOrEmpty(extraMessage) Then
          ' The extra message is prepended with no separator: "Save failed: " and "Access denied"
          ' give "Save failed: Access denied".
          logEvent.Message = extraMessage & logEvent.Message
        End If

        logEvent.TimeStamp = Now
        ' The logger name joins the prefix and the exception's source, e.g. "ErrorManager:MyLib"
        ' for source "MyLib", so NLog rules can route these events by name.
        logEvent.LoggerName = ErrorManagerLogger & exceptionToLog.Source

        ' These flags travel as event properties under the public constant names, for NLog layouts
        ' and filters to read.
        logEvent.Properties(IsUnhandledNLogPropertyName) = isUnhandled
        logEvent.Properties(IsTerminatingNLogPropertyName) = isTerminating
        logEvent.Properties(IsBackgroundOnlyNLogPropertyName) = backgroundOnly

        Dim logger As log.Logger = log.LogManager.GetLogger(logEvent.LoggerName)
        logger.Log(logEvent)
        Return
      End If

      ' Iterating a copy lets loggers run without the lock, and registrations made meanwhile only
      ' affect the next call.
      For Each logger As ILogger In GetLoggersSnapshot()
        If Not TypeOf logger Is IExceptionLogger Then
          Continue For
        ElseIf backgroundOnly AndAlso Not logger.IsBackgroundLogger Then
          Continue For
        End If

        Try
          DirectCast(logger, IExceptionLogger).LogError(exceptionToLog, isUnhandled, isTerminating, extraMessage)
        Catch ex As Exception
          ' Do not let this exception crash the app: we are in the error management code.
        End Try
      Next
    End Sub

    Private Shared Sub InternalLogMessage(ByVal message As String, ByVal title As String, ByVal severity As MessageSeverity, ByVal backgroundOnly As Boolean)
      If Not m_Enabled Then Return
      If UseNLog Then
        ' In NLog mode the title becomes part of the logger name and the severity picks the level.
        Dim logger As log.Logger = log.LogManager.GetLogger(ErrorManagerLogger & title)
        logger.Log(GetLevelFromSeverity(severity), message)
        Return
      End If

      For Each logger As ILogger In GetLoggersSnapshot()
        If Not TypeOf logger Is IMessageLogger Then
          Continue For
        ElseIf backgroundOnly AndAlso Not logger.IsBackgroundLogger Then
          Continue For
        End If

        Try
          DirectCast(logger, IMessageLogger).LogMessage(message, title, severity)
        Catch ex As Exception
          ' Do not let this exception crash the app: we are in the error management code.
        End Try
      Next
    End Sub

    ''' <summary>
    ''' Copies the logger list under the registration lock, so loggers can be called without
    ''' holding it.
    ''' </summary>
    Private Shared Function GetLoggersSnapshot() As ILogger()
      SyncLock GetType(ErrorManager)
        Return m_Loggers.ToArray()
      End SyncLock
    End Function

    Private Shared Function GetLevelFromSeverity(severity As MessageSeverity) As log.LogLevel
      ' Critical maps to Fatal, Important to Warn, and any other severity to Info.
      Select Case severity
        Case MessageSeverity.Critical
          Return log.LogLevel.Fatal
        Case MessageSeverity.Important
          Return log.LogLevel.Warn
        Case Else
          Return log.LogLevel.Info
      End Select
    End Function

    Public Shared Sub ShowTargets()
      ' Only targets in NLog's current configuration that implement IDisplayLogger are shown.
      For Each target In log.LogManager.Configuration.AllTargets.OfType(Of Logging.IDisplayLogger)()
        target.Show()
      Next
    End Sub

#End Region

#End Region

#End Region

  End Class


End Namespace
