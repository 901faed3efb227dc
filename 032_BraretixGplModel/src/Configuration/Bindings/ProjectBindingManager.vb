' Restores and persists the project's bindings as text. On serialization ProjectBindingManager
' writes each string-formattable binding as a binding string whose ends are path queries. On
' deserialization it only stores those strings and waits for the project's DevicePlatformChanged
' event, so the queries are resolved only once a device platform is set.
' ProjectBindingRestorationHelper then parses each string, resolves its Source and Target queries
' through the project's QueryManager, and asks the project's BindingManager to create the binding.
' An end that cannot be resolved becomes a MissingBindingSource or MissingBindingTarget that keeps
' the query text.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Network.Data
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Configuration
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Configuration.Bindings
    ''' <summary>
    ''' Turns binding strings back into bindings for one project; failures are absorbed into a
    ''' Nothing result or a placeholder end rather than thrown to the caller.
    ''' </summary>
    Public Class ProjectBindingRestorationHelper
        Implements IBindingRestorationHelper

        ''' <summary>
        ''' Gets the project
        ''' </summary>
        Private m_Project As Project
        Public ReadOnly Property Project As Project
            Get
                Return Me.m_Project
            End Get
        End Property
        Public Sub New(project As Project)
            Me.m_Project = project
        End Sub

        ''' <summary>
        ''' Restores serialized bindings
        ''' </summary>
        ''' <param name="bindingTexts"></param>
        ''' <param name="options"></param>
        Public Function RestoreBindings(bindingTexts As System.Collections.Generic.List(Of String), options As BindingCreationOptions) As List(Of IBinding) Implements IBindingRestorationHelper.RestoreBindings
            ' The result has one entry per input text, in the same order; an entry whose
            ' restoration failed is Nothing, so positions still line up with the input list.
            Dim bindingList As New List(Of IBinding)

            For Each bindingText As String In bindingTexts
                bindingList.Add(Me.RestoreBinding(bindingText, options))
            Next

            Return bindingList
        End Function

        ''' <summary>
        ''' Any exception from parsing the text, or from the parameter overload, gives Nothing
        ''' instead of propagating.
        ''' </summary>
        Public Function RestoreBinding(bindingText As String, options As BindingCreationOptions) As IBinding Implements IBindingRestorationHelper.RestoreBinding
            Try
                Dim bindingParameters = BindingStringFormatter.ScanBindingParameters(bindingText)

                Return Me.RestoreBinding(bindingParameters, options)
            Catch currentException As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Source and Target are read as required parameters and UpdateMode as optional. Any
        ''' exception, including one from looking up a parameter or from CreateBinding, makes the
        ''' result Nothing.
        ''' </summary>
        Public Function RestoreBinding(bindingParameters As ParameterInfoCollection, options As BindingCreationOptions) As IBinding Implements IBindingRestorationHelper.RestoreBinding
            Try
                Dim Source = Me.ResolveBindingSourceFromQuery(bindingParameters("Source").Value)
                Dim Target = Me.ResolveBindingTargetFromQuery(bindingParameters("Target").Value)
                ' UpdateMode stays Default when the parameter is absent or its text does not
                ' parse, for example a value "Sometimes" that names no BindingUpdateMode member.
                Dim UpdateMode As BindingUpdateMode = BindingUpdateMode.Default
                Dim updateModeValue As BindingUpdateMode
                If (bindingParameters.HasParameterNamed("UpdateMode")) Then
                    If ([Enum].TryParse(Of BindingUpdateMode)(bindingParameters("UpdateMode").Value, updateModeValue)) Then
                        UpdateMode = updateModeValue
                    End If
                End If

                ' The mode is written to the result of Clone, not to options itself, which
                ' RestoreBindings passes to every entry of its list.
                Dim optionsCopy = options.Clone

                optionsCopy.UpdateMode = UpdateMode

                Return Me.Project.BindingManager.CreateBinding(Source, Target, optionsCopy)
            Catch currentException As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Resolves the binding source from the query
        ''' </summary>
        ''' <param name="query"></param>
        ''' <returns></returns>
        Private Function ResolveBindingSourceFromQuery(query As String) As IBindingSource
            ' A failing query, or a resolved object that does not implement IBindingSource so that
            ' CType throws, yields a MissingBindingSource holding the query text; if the query
            ' resolves to Nothing, Nothing is returned unchanged.
            Try
                Return CType(Me.Project.QueryManager.ResolveObjectFromQuery(query), IBindingSource)
            Catch currentException As Exception
                Return New MissingBindingSource() With {.MissingObjectRepresentation = query}
            End Try
        End Function

        ''' <summary>
        ''' Resolves the binding target from the query
        ''' </summary>
        ''' <param name="query"></param>
        ''' <returns></returns>
        Private Function ResolveBindingTargetFromQuery(query As String) As IBindingTarget
            ' Mirrors the source resolver: an exception or a failed cast to IBindingTarget becomes
            ' a MissingBindingTarget that keeps the query text.
            Try
                Return CType(Me.Project.QueryManager.ResolveObjectFromQuery(query), IBindingTarget)
            Catch currentException As Exception
                Return New MissingBindingTarget() With {.MissingObjectRepresentation = query}
            End Try
        End Function
    End Class
End Namespace
Namespace Configuration.Bindings
    ''' <summary>
    ''' Keeps a reference to its project and listens to the project's DevicePlatformChanged event,
    ''' which drives the deferred restoration of deserialized bindings.
    ''' </summary>
    <Serializable()> _
    Public Class ProjectBindingManager
        Inherits BindingManager


        ''' <summary>
        ''' Keeps track of the project
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("Project")> _
        Private m_Project As Project

        Public ReadOnly Property Project As Project
            Get
                Return Me.m_Project
            End Get
        End Property

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="project"></param>
        Public Sub New(project As Project)
            Me.m_Project = project
            ' The subscription lets a platform change restore binding texts kept from
            ' deserialization; the deserialization constructor does not subscribe,
            ' OnAfterDeserialization does.
            AddHandler Me.m_Project.DevicePlatformChanged, AddressOf OnProjectDevicePlatformChanged
        End Sub

        ''' <summary>
        ''' Deserialization constructor
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Bindings are stored as a BindingCount entry plus entries Binding0 to Binding(n-1); only
        ''' bindings implementing IStringFormattable are written, and both ends are formatted as
        ''' Path queries so they can be resolved again. Example: three formattable bindings give
        ''' BindingCount 3 and keys Binding0, Binding1 and Binding2.
        ''' </summary>
        Protected Overloads Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            Dim bindables = Me.Bindings.OfType(Of IStringFormattable)()
            Dim bindingFormatter As New BindingStringFormatter() With {.SourceQueryBuildingOptions = New QueryBuildingOptions With {.RepresentationMode = QueryRepresentation.Path},
                                                                       .TargetQueryBuildingOptions = New QueryBuildingOptions With {.RepresentationMode = QueryRepresentation.Path}}

            info.AddValue("BindingCount", CInt(bindables.Count))
            For i As Int32 = 0 To bindables.Count - 1
                Dim currentBindable = bindables(i)
                info.AddValue("Binding" & CStr(i), currentBindable.GetFormattedString(bindingFormatter))
            Next
        End Sub

#If True Then
        ''' <summary>
        ''' Aggregate bindings till access.
        ''' </summary>
        ''' <remarks></remarks>
        <NonSerialized()> _
        Private m_BindingsDeserializationTexts As List(Of String)

        ''' <summary>
        ''' Store bindings till access
        ''' </summary>
        ''' <param name="info"></param>
        ''' <remarks></remarks>
        Protected Overloads Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
            ' Only reads the binding strings into m_BindingsDeserializationTexts; nothing is
            ' resolved here. Without a BindingCount entry the list stays Nothing and no
            ' restoration happens later. A count of 2 reads keys Binding0 and Binding1, as written
            ' by GetObjectData.
            MyBase.SetObjectData(info)
            Dim bindingCount As Int32 = 0
            If (SerializationTools.TryGetElementInSerializationInfo(info, "BindingCount", bindingCount)) Then
                Me.m_BindingsDeserializationTexts = New List(Of String)
                For i As Int32 = 0 To bindingCount - 1
                    Me.m_BindingsDeserializationTexts.Add(info.GetString("Binding" & CStr(i)))
                Next
            End If
        End Sub

        Protected Overrides Sub OnAfterDeserialization(info As System.Runtime.Serialization.SerializationInfo)
            MyBase.OnAfterDeserialization(info)

            'this handler is never detached 
            AddHandler Me.m_Project.DevicePlatformChanged, AddressOf OnProjectDevicePlatformChanged

        End Sub

        ''' <summary>
        ''' Only restore coherent 
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub RestoreDeserializedBindings()
            ' While the project has no device platform the texts are kept, so a later
            ' DevicePlatformChanged event can try again.
            If (Me.Project.DevicePlatform Is Nothing) Then
                Return
            Else
                If (Not Me.m_BindingsDeserializationTexts Is Nothing) Then
                    Try
                        'If Platform is not yet set do not try to resolve the binding source and target
                        Dim restorationHelper = New ProjectBindingRestorationHelper(Me.Project)
                        ' Each binding is restored with ForceBinding off and an update direction
                        ' from source to target.
                        Dim restorationOptions As New BindingCreationOptions() With {.ForceBinding = False, .UpdateDirection = BindingUpdateDirection.BindingSourceToTarget}
                        'Restore the serialized elements, creating binding with their resolution status
                        restorationHelper.RestoreBindings(Me.m_BindingsDeserializationTexts, restorationOptions)
                    Finally
                        ' Clearing in Finally makes restoration run at most once, even when it
                        ' throws; later platform changes then find Nothing and do nothing.
                        Me.m_BindingsDeserializationTexts = Nothing
                    End Try
                End If
            End If
        End Sub

        Private Sub OnProjectDevicePlatformChanged(sender As Object, e As EventArgs)
            Me.RestoreDeserializedBindings()
        End Sub
#End If
        ''' <summary>
        ''' Gets a displayable name for the queried object.
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <returns></returns>
        Public Overloads Function TryGetBindableObjectDisplayableName(obj As Object, ByRef displayableName As String) As Boolean
            ' Names are chosen in order: a variable component's full name, then a component's
            ' name, and for anything else a hierarchical query built by the QueryManager. An
            ' object that is both kinds of component gets its full name, because that test comes
            ' first. Any exception returns False and leaves displayableName unassigned.
            Try
                If (TypeOf obj Is Variables.IVariableComponent) Then
                    displayableName = DirectCast(obj, Variables.IVariableComponent).FullName.Value
                ElseIf (TypeOf obj Is Component) Then
                    displayableName = DirectCast(obj, Component).Name.Value
                Else
                    displayableName = Me.Project.QueryManager.BuildObjectQuery(obj, New QueryBuildingOptions() With {.RepresentationMode = QueryRepresentation.Hierarchical})
                End If
                Return True
            Catch currentException As Exception
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Gets the list of resources that are sources of bindings which target ultimately resolve to the source object
        ''' </summary>
        ''' <param name="source"></param>
        ''' <returns></returns>
        Public Function GetOutgoingBindingResources(source As IBindingSource) As HashSet(Of AdvancedConfigurableResource)
            Return Me.GetOutgoingBindingsNearestOwners(Of AdvancedConfigurableResource)(source)
        End Function

        ''' <summary>
        ''' Gets the list of view models that are sources of bindings which target ultimately resolve to the source object
        ''' </summary>
        ''' <param name="source"></param>
        ''' <returns></returns>
        Public Function GetOutgoingBindingViewModels(source As IBindingSource) As HashSet(Of Configuration.Common.ViewModel.ComponentViewModel)
            Return Me.GetOutgoingBindingsNearestOwners(Of Configuration.Common.ViewModel.ComponentViewModel)(source)
        End Function

        ''' <summary>
        ''' Gets the list of owners of a specified type that are sources of bindings which target ultimately resolve to the source object
        ''' </summary>
        ''' <param name="source"></param>
        ''' <returns></returns>
        Public Function GetOutgoingBindingsNearestOwners(Of T)(source As IBindingSource) As HashSet(Of T)
            ' Walks the source's own bindings and, for each target that is an IOwnedObject with a
            ' nearest owner of type T, collects that owner. The HashSet keeps each owner once, so
            ' two bindings targeting parts of the same resource yield one entry. Targets that are
            ' not owned objects, or have no owner of type T, are skipped.
            Dim ownersHashSet = New HashSet(Of T)
            Dim outgoingBindingOwners = From binding In source.Bindings
                                        Where TypeOf binding.Target Is IOwnedObject AndAlso DirectCast(binding.Target, IOwnedObject).NearestOwner(Of T)() IsNot Nothing
                                        Select DirectCast(binding.Target, IOwnedObject).NearestOwner(Of T)()

            For Each owner In outgoingBindingOwners
                ownersHashSet.Add(owner)
            Next

            Return ownersHashSet

        End Function
    End Class
End Namespace
