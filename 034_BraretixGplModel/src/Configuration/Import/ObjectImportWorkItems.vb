' Wraps one object import as a WorkItem that calls back into its ImportHandler, together with the
' event arguments raised when such an item is created. InternalExecute checks for cancellation
' first, then passes the same token to ImportHandler.ImportObject so the import can stop partway
' through.
Option Explicit On
Option Strict On


Imports System.Threading
Imports Braretix.Shared.Workers

Namespace Configuration.Import

  ''' <summary>
  ''' Event argument raised in event related to a object import work item
  ''' </summary>
  Public Class ObjectImportWorkItemEventArgs

    Inherits WorkItemEventArgs


    Private _ObjectToImport As IObjectImportInfo


    Public ReadOnly Property ObjectToImport As IObjectImportInfo
      Get
        Return _ObjectToImport
      End Get
    End Property

    ''' <summary>
    ''' Shadows the base property to return the typed item. The cast holds because the constructor
    ''' always passes an ImportWorkItem to the base.
    ''' </summary>
    Public Shadows ReadOnly Property WorkItem As ImportWorkItem
      Get
        Return DirectCast(MyBase.WorkItem, ImportWorkItem)
      End Get
    End Property


    Public Sub New(workItem As ImportWorkItem, objToImport As IObjectImportInfo)
      MyBase.New(workItem)

      _ObjectToImport = objToImport
    End Sub

  End Class

  ''' <summary>
  ''' Import work item
  ''' </summary>
  Public Class ImportWorkItem

    Inherits WorkItem

    Private _Handler As ImportHandler
    Private _ObjectToImport As IObjectImportInfo

    Public ReadOnly Property Handler As ImportHandler
      Get
        Return _Handler
      End Get
    End Property

    Public ReadOnly Property ObjectToImport As IObjectImportInfo
      Get
        Return _ObjectToImport
      End Get
    End Property


    Public Sub New(handler As ImportHandler, objectToImport As IObjectImportInfo)
      _Handler = handler
      _ObjectToImport = objectToImport
    End Sub

    Protected Overrides Sub InternalExecute()
      ' A cancelled item throws OperationCanceledException here, before any import work starts.
      Me.CancellationToken.ThrowIfCancellationRequested()

      Handler.ImportObject(ObjectToImport, CancellationToken)
    End Sub
  End Class

End Namespace
