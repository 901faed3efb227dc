' Runs a validation callback at most once per object for as long as a scope lives, keeping each
' object's outcome. A new scope registers itself in a shared map under its context.
' ValidateFomContext looks the scope up there, and when none is registered it simply runs the
' callback. Disposing removes the entry.
Imports Braretix.Network.Win.ObjectTree

Public Class ObjectValidationScope
  Implements IDisposable

  Private Shared _ScopeContexts As New Dictionary(Of Object, ObjectValidationScope)

  Private m_Disposed As Boolean
  Public ReadOnly Property Disposed() As Object
    Get
      Return m_Disposed
    End Get
  End Property


  Private m_AlreadyValidatedObjects As Dictionary(Of Object, Exception)
  Public ReadOnly Property AlreadyValidatedObjects() As Dictionary(Of Object, Exception)
    Get
      If (m_AlreadyValidatedObjects Is Nothing) Then
        m_AlreadyValidatedObjects = New Dictionary(Of Object, Exception)
      End If

      Return m_AlreadyValidatedObjects
    End Get
  End Property

  Private m_Context As Object
  Public ReadOnly Property Context() As Object
    Get
      Return m_Context
    End Get
  End Property


  Public Sub New(ByVal context As Object)
    m_Context = context

    ' A later scope for the same context replaces the earlier one in the map.
    _ScopeContexts(context) = Me
  End Sub


  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not m_Disposed Then
      ' A newer scope may have replaced this one; only unregister when the context still maps here.
      If GetScopeFromContext(Me.Context) Is Me Then _ScopeContexts.Remove(Me.Context)
    End If

    m_Disposed = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
  End Sub


  ''' <summary>
  ''' On the first call for an object, the callback runs and its outcome is stored: Nothing on
  ''' success, or the exception. Later calls rethrow that same exception, or return without running
  ''' again.
  ''' </summary>
  Public Sub Validate(ByVal obj As Object, ByVal callBackMethode As Action)
    If (AlreadyValidatedObjects.ContainsKey(obj)) Then
      If (AlreadyValidatedObjects(obj) IsNot Nothing) Then
        Throw AlreadyValidatedObjects(obj)
      End If
    Else
      Try
        callBackMethode.Invoke()
      Catch ex As Exception
        AlreadyValidatedObjects.Add(obj, ex)
        Throw
      End Try

      AlreadyValidatedObjects.Add(obj, Nothing)
    End If

  End Sub


  Public Shared Sub ValidateFomContext(ByVal context As Object, ByVal obj As Object, ByVal callBackMethode As Action)
    Dim scope = ObjectValidationScope.GetScopeFromContext(context)
    If (scope IsNot Nothing) Then
      scope.Validate(obj, callBackMethode)
    Else
      callBackMethode.Invoke()
    End If
  End Sub


  Public Shared Function GetScopeFromContext(ByVal context As Object) As ObjectValidationScope
    Dim scope As ObjectValidationScope = Nothing

    ' Returns Nothing when the context has no scope. A Nothing context makes TryGetValue throw.
    _ScopeContexts.TryGetValue(context, scope)

    Return scope
  End Function

End Class
