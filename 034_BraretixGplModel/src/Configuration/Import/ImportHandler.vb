' Base for importers that list objects on a device and bring them into a project. After listing,
' callers either import one object synchronously through ImportObject or queue ImportWorkItems on
' the handler's own ImportWorker. The ObjectImportWorkItemCreated event is raised before each item
' is queued. Shared functions ask ObjectImportHandlerProviderAttribute whether a type has a
' handler and in which contexts, and create handlers through it. Dispose disposes the worker once.
Option Explicit On
Option Strict On

Imports System.Threading
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared.Workers

Namespace Configuration.Import
  Public MustInherit Class ImportHandler
    Implements IDisposable

    Private m_IsDisposed As Boolean


    ''' <summary>
    ''' This worker is owned by the handler and disposed by Dispose; every item from
    ''' ImportObjectAsync is queued on it.
    ''' </summary>
    Private _ImportWorker As New ImportWorker With {.Enabled = True}
    Private _Project As Project


    Public MustOverride ReadOnly Property ImportedObjectType As Type

    Public MustOverride ReadOnly Property ImportInfoType As Type

    Public MustOverride Function ListObjects() As List(Of IObjectImportInfo)

    Public MustOverride Sub ImportObject(obj As IObjectImportInfo, cancellationToken As CancellationToken)


    Public Property IsDisposed As Boolean
      Get
        Return m_IsDisposed
      End Get
      Protected Set(value As Boolean)
        m_IsDisposed = value
      End Set
    End Property

    Public ReadOnly Property ImportWorker As ImportWorker
      Get
        Return _ImportWorker
      End Get
    End Property

    ''' <summary>
    ''' Derived from the project that the constructor stores, which the constructor does not check.
    ''' </summary>
    Public ReadOnly Property Platform As Platforms.Platform
      Get
        Return Project.DevicePlatform
      End Get
    End Property

    Public ReadOnly Property Project As Project
      Get
        Return _Project
      End Get
    End Property

    Public Event ObjectImportWorkItemCreated(sender As Object, e As ObjectImportWorkItemEventArgs)

    Public Sub New(project As Project)
      _Project = project
    End Sub

    ''' <summary>
    ''' The flag is set before the worker is disposed, so repeated calls do nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      If Not Me.IsDisposed Then
        Me.IsDisposed = True

        Me.ImportWorker.Dispose()
      End If
    End Sub

    ''' <summary>
    ''' Each object is queued separately. Because the dictionary maps objects to items, a list
    ''' holding the same object twice queues it twice but keeps only the last item.
    ''' </summary>
    Public Function ImportObjectsAsync(objects As List(Of IObjectImportInfo)) As Dictionary(Of IObjectImportInfo, ImportWorkItem)
      Dim importWorkItems As New Dictionary(Of IObjectImportInfo, ImportWorkItem)()

      For Each [object] In objects
        Dim importWorkItem = ImportObjectAsync([object])
        importWorkItems([object]) = importWorkItem
      Next
      Return importWorkItems
    End Function

    Public Overridable ReadOnly Property CanCheckIfObjectIsInProject As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' The event is raised before queuing, so subscribers get the item before the worker can run
    ''' it.
    ''' </summary>
    Public Function ImportObjectAsync(obj As IObjectImportInfo) As ImportWorkItem
      Dim importWorkItem = New ImportWorkItem(Me, obj)
      RaiseEvent ObjectImportWorkItemCreated(Me, New ObjectImportWorkItemEventArgs(importWorkItem, obj))

      ImportWorker.AddWorkItem(importWorkItem)
      Return importWorkItem
    End Function

    ''' <summary>
    ''' Runs the import on the calling thread with no way to cancel it.
    ''' </summary>
    Public Sub ImportObject(obj As IObjectImportInfo)
      ImportObject(obj, CancellationToken.None)
    End Sub

    ''' <summary>
    ''' Returns False by default, as CanCheckIfObjectIsInProject does; derived handlers override it
    ''' with a real check.
    ''' </summary>
    Public Overridable Function IsObjectInProject(obj As IObjectImportInfo) As Boolean
      Return False
    End Function

#Region "Parent/children import workflow management"
    Public Shared Function HasImportHandler(objType As Type) As Boolean
      Return HasImportHandler(objType, Nothing)
    End Function

    ''' <summary>
    ''' A null or empty context only asks whether any handler exists. Otherwise the context must be
    ''' one of the type's declared contexts, and that list is empty when the type declares none.
    ''' </summary>
    Public Shared Function HasImportHandler(objType As Type, context As String) As Boolean
      If Not ObjectImportHandlerProviderAttribute.CanProvideImportHandler(objType) Then Return False

      If String.IsNullOrEmpty(context) Then Return True

      Return GetImportContexts(objType).Contains(context)
    End Function

    Public Shared Function CreateImportHandler(objType As Type, project As Project) As ImportHandler
      Return ObjectImportHandlerProviderAttribute.ProvideImportHandler(objType, project)
    End Function

    Public Shared Function CreateImportHandler(objType As Type, project As Project, context As String) As ImportHandler
      Return ObjectImportHandlerProviderAttribute.ProvideImportHandler(objType, project, context)
    End Function

    Public Shared Function HasImportContexts(objType As Type) As Boolean
      Return ObjectImportHandlerProviderAttribute.CanProvideImportContexts(objType)
    End Function

    ''' <summary>
    ''' Never returns Nothing; a type without contexts, or a provider that returns Nothing, yields
    ''' an empty array.
    ''' </summary>
    Public Shared Function GetImportContexts(objType As Type) As String()
      Dim contexts As String() = Nothing
      If HasImportContexts(objType) Then
        contexts = ObjectImportHandlerProviderAttribute.ProvideImportContexts(objType)
      End If
      Return If(contexts, New String() {})
    End Function

#End Region
  End Class

End Namespace
