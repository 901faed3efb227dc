Imports Braretix.Shared.Collections

Namespace ObjectTree
''' <summary>
''' Node shown when several objects are selected at once.
''' </summary>
Public Class MultipleDisplayableObject : Inherits DisplayableObject

#Region " CTOR "

  Public Sub New(ByVal parent As IDisplayableObject)
    MyBase.New(parent)
  End Sub

#Region " Overrides "

  Public Overrides ReadOnly Property DisplayName() As String
    Get
      Return "Multiple Objects"
    End Get
  End Property

#End Region

#End Region

#Region " Selection "

  Public Overridable Sub BeginSelection()
  End Sub

  Public Overridable Sub EndSelection()
  End Sub

  ''' <summary>
  ''' Stops and restarts copying a change of one selected object to the others; the base object
  ''' copies nothing.
  ''' </summary>
  Public Overridable Sub SuspendReplicatePropertyChange()
  End Sub

  Public Overridable Sub ResumeReplicatePropertyChange()
  End Sub

  ''' <summary>
  ''' Reports the selected containers a change could not be copied to; the base object shows
  ''' nothing.
  ''' </summary>
  Public Overridable Sub SetPropertyReplicationWarning(ByVal prop As Braretix.Shared.Properties.ObjectProperty, ByVal errors As Dictionary(Of Braretix.Shared.Properties.IObjectPropertyContainer, Exception))
  End Sub

#End Region

#Region " Change Notification "

  ''' <summary>
  ''' The empty overrides mean list changes under this object raise no notifications.
  ''' </summary>
  Protected Overrides Sub OnObjectInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IDisplayableObject))
  End Sub

  Protected Overrides Sub OnObjectRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IDisplayableObject))
  End Sub

#End Region

End Class
End Namespace
