Imports System

Namespace Bindings

    ''' <summary>
    ''' This intem is used to keep all the incomming bindings of an object so that they stay unchanged even if the object/or objects owning it (or them) suffers some changes
    ''' It is initialized by the configuration module
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ObjectPropertyBindingRestorePoint

        Private m_BindingStrings As New List(Of String)
        ''' <summary>
        ''' This is the live list, so strings a caller adds or removes here change what
        ''' RestoreBindings replays.
        ''' </summary>
        Public ReadOnly Property BindingStrings() As List(Of String)
            Get
                Return m_BindingStrings
            End Get
        End Property

        ''' <summary>
        ''' This method will backup all the incomming bindings 
        ''' </summary>
        ''' <param name="container"></param>
        ''' <remarks></remarks>
        Public Sub BackupIncommingBindings(ByVal container As Braretix.Shared.Properties.IObjectPropertyContainer)
            'The restore point works with strong references (so that it will find the objects when restored)
            Dim formatter As New BindingStringFormatter With {.SourceQueryBuildingOptions = New Queries.QueryBuildingOptions With {.RepresentationMode = Queries.QueryRepresentation.Strong},
                                                              .TargetQueryBuildingOptions = New Queries.QueryBuildingOptions With {.RepresentationMode = Queries.QueryRepresentation.Strong}}
            Dim incommingBindings = Properties.ObjectPropertyBindingHelper.GetContainerIncommingBindings(container, True)
            ' Only bindings that implement IStringFormattable are backed up; any others are
            ' skipped without notice.
            For Each formattableBinding In incommingBindings.OfType(Of Tools.IStringFormattable)()
                Dim formattedBinding = formattableBinding.GetFormattedString(formatter)
                ' Duplicates are compared as strings, so the same binding seen twice is stored
                ' once and backup order is kept.
                If Not m_BindingStrings.Contains(formattedBinding) Then
                    m_BindingStrings.Add(formattedBinding)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Default options force the binding and update the target from the source.
        ''' </summary>
        Public Sub RestoreBindings(ByVal helper As Braretix.Shared.Bindings.IBindingRestorationHelper)
            'Default binding creation options
            RestoreBindings(helper, New BindingCreationOptions With {.ForceBinding = True, .UpdateDirection = BindingUpdateDirection.TargetFromSource})
        End Sub
        ''' <summary>
        ''' restore binding using the Binding string formatter helper methods
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RestoreBindings(ByVal helper As Braretix.Shared.Bindings.IBindingRestorationHelper, ByVal bindingCreationOptions As BindingCreationOptions)
            ' Strings are replayed in backup order and never removed, so the same restore point
            ' can be restored more than once.
            For Each bindingString In m_BindingStrings
                Dim newbinding = helper.RestoreBinding(bindingString, bindingCreationOptions)
                ' Nothing means the helper could not rebuild this binding; the rest are still
                ' attempted.
                If newbinding Is Nothing Then Continue For
                ' A binding where either end resolved only to a placeholder is disposed, so no
                ' half-resolved binding is left attached.
                If TypeOf (newbinding.Source) Is MissingBindingSource OrElse TypeOf (newbinding.Target) Is MissingBindingTarget Then newbinding.Dispose()
            Next
        End Sub

    End Class
End Namespace
