' Keeps a registry that maps an importable object type plus an optional context string to the
' selection form used to import it, and drives the import dialog from that registry. Registration
' requires that the type has an import handler and that the form derives from ImportSelectionForm,
' and a Nothing context is stored under the empty string. ShowImportDialog looks up the form,
' checks that the device is online and not being debugged, creates a handler, lists candidate
' objects and shows the form modally. While the dialog is open, import worker state changes open
' and close a batch update on the resources tree.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Workers
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.Model

Namespace IP2

    Public Class ImportHelper

        Public Sub New(ByVal application As GplApplication)
            _Application = application
        End Sub

        ''' <summary>
        ''' Set once by the constructor; the project manager and the UI platform used by the dialog
        ''' and the state handler are both reached through it.
        ''' </summary>
        Dim _Application As GplApplication

        Protected ReadOnly Property Application() As GplApplication
            Get
                Return _Application
            End Get
        End Property

        'contains the registration of all types supported by this importHelper
        'and its associated ui (import form to use)
        Private ReadOnly RegisteredImportableObjectType As New Dictionary(Of Type, Dictionary(Of String, Type))

        Public Sub RegisterImportableObjectType(ByVal objType As Type, ByVal formType As Type)
            RegisterImportableObjectType(objType, Nothing, formType)
        End Sub

        ''' <summary>
        ''' Both checks run before anything is stored, so a rejected call leaves the registry
        ''' unchanged.
        ''' </summary>
        Public Sub RegisterImportableObjectType(ByVal objType As Type, ByVal context As String, ByVal formType As Type)

            If Not ImportHandler.HasImportHandler(objType) Then
                Throw New ArgumentException(String.Format("The type {0} does not have an associated import handler.", objType?.FullName), NameOf(formType))
            End If

            If Not GetType(ImportSelectionForm).IsAssignableFrom(formType) Then
                Throw New ArgumentException(String.Format("The {0} argument must inherit from {1}.", NameOf(formType), NameOf(ImportSelectionForm)), NameOf(formType))
            End If

            Dim typeAndImportForm As Dictionary(Of String, Type) = Nothing

            ' The inner dictionary is created on the first registration of a type; for example,
            ' registering (T, Nothing, F1) and then (T, "x", F2) leaves one entry for T with the
            ' keys "" and "x".
            If Not RegisteredImportableObjectType.TryGetValue(objType, typeAndImportForm) Then
                typeAndImportForm = New Dictionary(Of String, Type)
                RegisteredImportableObjectType.Add(objType, typeAndImportForm)
            End If

            ' Nothing and the empty string address the same entry, so the overloads without
            ' context and an explicit empty context are interchangeable.
            If context Is Nothing Then context = String.Empty

            ' Assigning through the indexer replaces any form already registered for this type and
            ' context instead of failing.
            typeAndImportForm(context) = formType
        End Sub

        Public Function UnregisterImportableObjectType(ByVal objType As Type) As Boolean
            Return UnregisterImportableObjectType(objType, Nothing)
        End Function

        ''' <summary>
        ''' Returns whether the context entry existed. When the last context of a type is removed,
        ''' the type itself is dropped; continuing the example, removing "" and then "x" removes T
        ''' entirely.
        ''' </summary>
        Public Function UnregisterImportableObjectType(ByVal objType As Type, ByVal context As String) As Boolean
            Dim typeAndImportForm As Dictionary(Of String, Type) = Nothing

            If Not RegisteredImportableObjectType.TryGetValue(objType, typeAndImportForm) Then
                Return False
            End If

            If context Is Nothing Then context = String.Empty

            Dim result = typeAndImportForm.Remove(context)
            If typeAndImportForm.Count = 0 Then
                RegisteredImportableObjectType.Remove(objType)
            End If

            Return result
        End Function

        ''' <summary>
        ''' True while at least one context is registered, because an emptied inner dictionary is
        ''' removed on unregister.
        ''' </summary>
        Public Function IsImportableObjectType(ByVal objType As Type) As Boolean
            Return RegisteredImportableObjectType.Keys.Contains(objType)
        End Function

        Public Function GetImportFormType(ByVal objType As Type) As Type
            Return GetImportFormType(objType, Nothing)
        End Function

        ''' <summary>
        ''' Returns Nothing when either the type or the context is unknown, with no fallback from a
        ''' named context to the default one.
        ''' </summary>
        Public Function GetImportFormType(ByVal objType As Type, ByVal context As String) As Type
            Dim typeAndImportForm As Dictionary(Of String, Type) = Nothing

            If Not RegisteredImportableObjectType.TryGetValue(objType, typeAndImportForm) Then
                Return Nothing
            End If

            If context Is Nothing Then context = String.Empty

            Dim importFormType As Type = Nothing
            typeAndImportForm.TryGetValue(context, importFormType)

            Return importFormType
        End Function

        Public Sub ShowImportDialog(ByVal objectType As Type, ByVal owner As System.Windows.Forms.Form)
            ShowImportDialog(objectType, Nothing, owner)
        End Sub

        Public Sub ShowImportDialog(ByVal objectType As Type, ByVal context As String, ByVal owner As System.Windows.Forms.Form)
            ShowImportDialog(objectType, context, owner, Nothing)
        End Sub

        Public Sub ShowImportDialog(ByVal objectType As Type, ByVal owner As System.Windows.Forms.Form, ByVal formSetupCallback As Action(Of ImportSelectionForm))
            ShowImportDialog(objectType, Nothing, owner, formSetupCallback)
        End Sub

        ''' <summary>
        ''' Registry problems throw before any UI is shown, whereas the device and debugger checks
        ''' only inform the user and return.
        ''' </summary>
        Public Sub ShowImportDialog(ByVal objectType As Type, ByVal context As String, ByVal owner As System.Windows.Forms.Form, ByVal formSetupCallback As Action(Of ImportSelectionForm))
            If objectType Is Nothing Then Throw New ArgumentNullException(NameOf(objectType), String.Format("The {0} argument cannot be null.", NameOf(objectType)))

            Dim importFormType = GetImportFormType(objectType, context)

            If importFormType Is Nothing Then Throw New InvalidOperationException(String.Format("The type {0} does not have a registered import form type.", objectType.FullName))

            If Not Application.ProjectManager.Project.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show("This action can only be done when the device is online.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            If Application.ProjectManager.Project.DevicePlatform.Debugger.Active Then
                MessageBox.Show("This action cannot be performed while a debug session is active.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            Dim importHandler As ImportHandler

            ' An empty context uses the factory overload without context, matching how
            ' registration maps Nothing to the empty string.
            If String.IsNullOrEmpty(context) Then
                importHandler = Braretix.Gpl.Model.Configuration.Import.ImportHandler.CreateImportHandler(objectType, Application.ProjectManager.Project)
            Else
                importHandler = Braretix.Gpl.Model.Configuration.Import.ImportHandler.CreateImportHandler(objectType, Application.ProjectManager.Project, context)
            End If

            If importHandler Is Nothing Then Throw New InvalidOperationException(String.Format("An import handler cannot be created for type {0}.", objectType.FullName))
            Dim objectsToSelectFrom = GetObjectsToSelectFrom(importHandler)
            ' Nothing means the listing failed and the user has already been told.
            If objectsToSelectFrom Is Nothing Then Return

            ' Reached when listing succeeded but returned no objects.
            If objectsToSelectFrom.Count = 0 Then
                MessageBox.Show("No objects available.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' Subscribed only once the form will really be shown, and removed in Finally, so the
            ' handler does not outlive the dialog even if form creation or ShowDialog throws.
            AddHandler importHandler.ImportWorker.StateChanged, AddressOf OnImportWorkerStateChanged
            Try
                ' The registered form type needs a parameterless constructor for
                ' Activator.CreateInstance, and Using disposes the form once the modal call
                ' returns.
                Using form = CType(Activator.CreateInstance(importFormType), ImportSelectionForm)

                    form.Application = Me.Application
                    form.ImportHandler = importHandler
                    form.Objects = objectsToSelectFrom

                    ' The callback runs after the standard properties are set, so it can adjust
                    ' them, and before the owner is assigned and the form is shown.
                    formSetupCallback?.Invoke(form)
                    form.Owner = owner
                    form.ShowDialog(form.Owner)
                End Using
            Finally
                RemoveHandler importHandler.ImportWorker.StateChanged, AddressOf OnImportWorkerStateChanged
            End Try
        End Sub

        Private Function GetObjectsToSelectFrom(ByVal handler As ImportHandler) As List(Of Object)
            ' A failed listing is shown to the user and yields Nothing instead of an exception.
            Dim objects As List(Of IObjectImportInfo)

            Try
                objects = handler.ListObjects()
            Catch ex As Exception
                'do not propagate listing exceptions; the failure is shown to the user instead
                'any real exception during import will still be handled by the worker and properly propagated to the caller
                MessageBox.Show(String.Format("The objects to import could not be listed: {0}", ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try
            ' The typed list is converted to a List(Of Object) to fit the form's Objects property.
            Return objects.Cast(Of Object)().ToList()
        End Function

        ''' <summary>
        ''' Worker events may arrive off the UI thread, so the call is re-posted to the resources
        ''' tree's thread before its tree manager is touched.
        ''' </summary>
        Private Sub OnImportWorkerStateChanged(ByVal sender As Object, ByVal e As WorkerStateChangedEventArgs)
            Dim resourcesTree = Application.UIPlatform.ResourcesTreeDisplayer

            If resourcesTree.InvokeRequired Then
                Call resourcesTree.BeginInvoke(New EventHandler(AddressOf OnImportWorkerStateChanged), sender, e)
                Return
            End If

            ' Working opens a batch update on the tree and any other state closes it, so tree
            ' changes made while the import runs fall inside one batch. The InBatchUpdate checks
            ' stop repeated notifications of the same state from opening twice or closing an
            ' update that is not open.
            Select Case e.NewValue
                Case WorkerState.Working
                    If Not Application.UIPlatform.ResourcesTreeDisplayer.TreeManager.InBatchUpdate Then
                        Call Application.UIPlatform.ResourcesTreeDisplayer.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)

                    End If
                Case Else
                    If Application.UIPlatform.ResourcesTreeDisplayer.TreeManager.InBatchUpdate Then
                        Call Application.UIPlatform.ResourcesTreeDisplayer.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)

                    End If
            End Select
        End Sub

    End Class

End Namespace
