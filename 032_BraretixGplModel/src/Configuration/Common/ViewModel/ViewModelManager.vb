Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization

Namespace Configuration.Common.ViewModel

    ''' <summary>
    ''' Represent a class that create ViewModel object of a specific type.
    ''' </summary>
    Public MustInherit Class ViewModelCreator
        Implements IDisposable

        ''' <summary>
        ''' The creator keeps the manager passed in as it is, without checking it for Nothing.
        ''' </summary>
        Private m_ViewModelManager As ViewModelManager
        Private m_Disposed As Boolean

#Region "Public Properties"
        ''' <summary>
        ''' Get the ViewModelManager of this creator.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public ReadOnly Property ViewModelManager As ViewModelManager
            Get
                Return m_ViewModelManager
            End Get
        End Property

        ''' <summary>
        ''' Indicates whether or not the current object has been disposed.
        ''' </summary>
        Public ReadOnly Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
        End Property

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Default contrustor.
        ''' </summary>
        ''' <param name="viewModelManager">The ViewModelManager of this creator.</param>
        Public Sub New(viewModelManager As ViewModelManager)
            m_ViewModelManager = viewModelManager
        End Sub

#End Region

#Region "Dispose"

        ''' <summary>
        ''' Virtual method that is used by dispose.
        ''' </summary>
        ''' <param name="disposing">True if the object must be disposed; otherwise, false.</param>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not m_Disposed Then

            End If

            m_Disposed = True
        End Sub

        ''' <summary>
        ''' Free allocated resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Abstract"

        ''' <summary>
        ''' Method used to create a new instance of a ViewModel
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        Public MustOverride Function CreateViewModelObject(value As Object) As ComponentViewModel

        ''' <summary>
        ''' Method that retrieve the ViewModel type corresponding to the provided resource
        ''' </summary>
        ''' <param name="value">The type of the resource for which the ViewModel must be found.</param>
        ''' <returns>The ViewModel corresponding to the provided resource.</returns>
        Public MustOverride Function GetViewModelObjectType(value As Type) As Type

#End Region

    End Class

    ''' <summary>
    ''' Represents a ViewModelCreator for Resource/ResourceProperty classes
    ''' </summary>
    Public Class CommonViewModelCreator
        Inherits ViewModelCreator

#Region "Constructor"
        ''' <summary>
        ''' Default contrustor.
        ''' </summary>
        ''' <param name="viewModelManager">The ViewModelManager of this creator.</param>
        Public Sub New(viewModelManager As ViewModelManager)
            MyBase.New(viewModelManager)
        End Sub

#End Region

        ''' <summary>
        ''' Method used to create a new instance of a ViewModel for Resource/Resource properties classes
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        Public Overrides Function CreateViewModelObject(value As Object) As ComponentViewModel
            ' Select Case True takes the first Case that is true. Returning Nothing means this
            ' creator does not handle the value, and the manager goes on to the next creator.
            Select Case True
                Case TypeOf (value) Is InternalVariableResource
                    Return New InternalVariableResourceViewModel(CType(value, InternalVariableResource))

                Case TypeOf (value) Is LookupTableProperty
                    Return New LookupTableViewModel(CType(value, LookupTableProperty))

                Case TypeOf (value) Is LookupTableEntry
                    Return New LookupTableEntryViewModel(CType(value, LookupTableEntry))

                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Method that retrieve the ViewModel type corresponding to the provided resource
        ''' </summary>
        ''' <param name="value">The type of the resource for which the ViewModel must be found.</param>
        ''' <returns>The ViewModel corresponding to the provided resource.</returns>
        Public Overrides Function GetViewModelObjectType(value As System.Type) As System.Type
            ' This always returns Nothing, so this creator never answers a type lookup. Types that
            ' only it handles give Nothing from the manager's GetViewModelObjectType.
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' Represents the ViewModelManager class.
    ''' </summary>
    <Serializable()>
    Public Class ViewModelManager
        Inherits SerializableObject
        Implements IDisposable


#Region "Member fields"
        ''' <summary>
        ''' The cache is keyed by the model object itself, so lookups rely on that object's
        ''' equality. Each model object has at most one wrapper. This is the only field written when
        ''' the manager is saved.
        ''' </summary>
        <XmlElementName("ComponentViewModels")>
        Private m_ViewModels As Dictionary(Of Object, ComponentViewModel)

        ''' <summary>
        ''' The disposed flag, the creators and the project are left out of the saved form. Only the
        ''' wrapper cache is written and read back.
        ''' </summary>
        <NonSerialized()>
        Private m_Disposed As Boolean

        <NonSerialized()>
        Private m_ViewModelCreators As List(Of ViewModelCreator)

        <NonSerialized()>
        Private m_Project As Project

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Get the Project of this manager
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public ReadOnly Property Project As Project
            Get
                Return m_Project
            End Get
        End Property

        ''' <summary>
        ''' Get the ViewModels created by this manager.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public ReadOnly Property ViewModels As Dictionary(Of Object, ComponentViewModel)
            Get
                ' The cache is created empty on demand, so callers never get Nothing, even when
                ' loading left the field unset.
                If (m_ViewModels Is Nothing) Then
                    m_ViewModels = New Dictionary(Of Object, ComponentViewModel)()
                End If

                Return m_ViewModels
            End Get
        End Property

        ''' <summary>
        ''' Get whether this object is disposed or not.
        ''' </summary>
        ''' <value></value>
        ''' <returns>True if the current object has been disposed; otherwise, false.</returns>
        Public ReadOnly Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Construct a ViewModelManager with the given value.
        ''' </summary>
        ''' <param name="value">The Project of this manager</param>
        Public Sub New(value As Project)
            m_Project = value
            InitializeCollection()
        End Sub


#End Region

#Region "Implementation"

        ''' <summary>
        ''' Creator order matters because the first creator that returns a non-Nothing result wins.
        ''' The BACnet and ShortStack creators are asked before the common one, and a creator added
        ''' after CommonViewModelCreator only sees objects the earlier ones rejected.
        ''' </summary>
        Private Sub InitializeCollection()
            m_ViewModels = New Dictionary(Of Object, ComponentViewModel)()
            m_ViewModelCreators = New List(Of ViewModelCreator)()
            m_ViewModelCreators.Add(New Braretix.Gpl.Model.Configuration.Bacnet.ViewModel.BacnetViewModelCreator(Me))
            m_ViewModelCreators.Add(New Braretix.Gpl.Model.Configuration.ShortStack.ViewModel.ShortStackViewModelCreator(Me))
            m_ViewModelCreators.Add(New CommonViewModelCreator(Me))
        End Sub

        ''' <summary>
        ''' Dispose the object.
        ''' </summary>
        ''' <param name="disposing">True if the object must be disposed; otherwise, false.</param>
        Protected Overridable Sub Dispose(disposing As Boolean)
            Dim viewModelArray As ComponentViewModel()
            Dim viewModelCreators As ViewModelCreator()

            ' Repeated calls do nothing. With disposing False, only the flag is set and no wrapper
            ' or creator is disposed.
            If Not Me.Disposed Then
                If (disposing) Then
                    ' The values are copied to an array first, so the loop still runs if a
                    ' wrapper's Dispose changes the cache.
                    viewModelArray = m_ViewModels.Values.ToArray()
                    For Each item In viewModelArray
                        item.Dispose()
                    Next
                    m_ViewModels.Clear()

                    ' Creators are disposed after the wrappers, and the list is emptied
                    ' afterwards. Any lookup after this finds no creator and returns Nothing.
                    viewModelCreators = m_ViewModelCreators.ToArray()
                    For Each creator In viewModelCreators
                        creator.Dispose()
                    Next

                    m_ViewModelCreators.Clear()

                End If
                m_Disposed = True
            End If

        End Sub

        ''' <summary>
        ''' Free allocated resources.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Method used to find a ViewModel object based on a model object.
        ''' </summary>
        ''' <param name="modelObject">The model object associated with the ViewModel that we want to find.</param>
        ''' <returns>The ViewModel associated with the model object if found; otherwise, nothing.</returns>
        Public Function GetViewModelObject(modelObject As Object) As ComponentViewModel
            Return GetViewModelObject(modelObject, True)
        End Function

        ''' <summary>
        ''' Method used to find a ViewModel object based on a model object.
        ''' </summary>
        ''' <param name="modelObject">The model object associated with the ViewModel that we want to find.</param>
        ''' <param name="createIfNotExits">True if the viewModel must be created in case it doesn't exists, otherwise, false.</param>
        ''' <returns>The ViewModel associated with the model object if found; otherwise, nothing.</returns>
        Public Function GetViewModelObject(modelObject As Object, createIfNotExits As Boolean) As ComponentViewModel
            Dim result As ComponentViewModel = Nothing

            ' Dictionary.TryGetValue throws ArgumentNullException when modelObject is Nothing, so
            ' a Nothing model object is never looked up or cached.
            Me.ViewModels.TryGetValue(modelObject, result)
            If (result Is Nothing) Then
                If (createIfNotExits) Then
                    result = CreateViewModelObject(modelObject)

                    ' When no creator handles the object, nothing is cached. Every later call asks
                    ' all creators again and returns Nothing.
                    If (result IsNot Nothing) Then
                        Me.ViewModels(modelObject) = result
                    End If
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Method that retrieve the ViewModel type corresponding to the provided resource
        ''' </summary>
        ''' <param name="resourceType">The type of the resource for which the ViewModel must be found.</param>
        ''' <returns>The ViewModel corresponding to the provided resource.</returns>
        Public Function GetViewModelObjectType(resourceType As Type) As Type
            Dim viewModelType As Type = Nothing

            ' This returns the first non-Nothing answer, in the same creator order used for
            ' creation.
            For Each creator As ViewModelCreator In m_ViewModelCreators
                viewModelType = creator.GetViewModelObjectType(resourceType)
                If (viewModelType IsNot Nothing) Then
                    Exit For
                End If
            Next


            Return viewModelType
        End Function

        ''' <summary>
        ''' Fill the serialization info with internal data of this manager.
        ''' </summary>
        ''' <param name="info">The SerializationInfo containing the data.</param>
        ''' <param name="context">The source of this serialization.</param>
        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)

            ' Add our own values.
            info.AddValue("ComponentViewModels", m_ViewModels)
        End Sub

        ''' <summary>
        ''' Set the internal data of the SerializableObject from the provided SerializationInfo.
        ''' </summary>
        ''' <param name="info">The SerializationInfo containing the data required to initialize the object.</param>
        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)


            InitializeCollection()

            ' Retrieve values from serialization.
            SerializationTools.TryGetElementInSerializationInfo(info, "ComponentViewModels", m_ViewModels, New Dictionary(Of AdvancedConfigurableResource, ComponentViewModel))
        End Sub

        ''' <summary>
        ''' Method that will create a ViewModel type corresponding to the provided resource
        ''' </summary>
        ''' <param name="resource">The resource from which the ViewModel must be created.</param>
        ''' <returns>The created ViewModel.</returns>
        Private Function CreateViewModelObject(resource As Object) As ComponentViewModel
            Dim result As ComponentViewModel = Nothing

            For Each creator As ViewModelCreator In m_ViewModelCreators
                result = creator.CreateViewModelObject(resource)
                If (result IsNot Nothing) Then
                    Exit For
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' Get the ViewModelCreator associated with the given type.
        ''' </summary>
        ''' <param name="type">The type of the ViewModelCreator.</param>
        ''' <returns>A ViewModelCreator for the given type if exists; otherwise, nothing.</returns>
        Public Function GetViewModelCreator(type As Type) As ViewModelCreator
            For Each creator As ViewModelCreator In m_ViewModelCreators
                ' This is an exact type match, so a creator whose type derives from the requested
                ' type is not returned.
                If (creator.GetType().Equals(type)) Then
                    Return creator
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Remove the viewmodel associated with a modelObject from this manager.
        ''' </summary>
        ''' <param name="modelObject">The model object to remove from the ViewModel manager.</param>
        Public Sub RemoveViewModelObject(modelObject As Object)
            ' Removing an object that is not cached does nothing. The wrapper is only dropped from
            ' the cache; it is not disposed here.
            If (Me.ViewModels.ContainsKey(modelObject)) Then
                Me.ViewModels.Remove(modelObject)
            End If
        End Sub

        ''' <summary>
        ''' Get the list of ViewModel of the given type.
        ''' </summary>
        ''' <param name="type">The type of viewModels to get.</param>
        ''' <returns>The list of ViewModel of the given type.</returns>
        Public Function GetViewModels(type As Type) As List(Of ComponentViewModel)
            Dim result As New List(Of ComponentViewModel)()

            For Each item In Me.ViewModels.Values
                ' This is an exact type match, so wrappers of derived types are left out of the
                ' result.
                If (item.GetType() Is type) Then
                    result.Add(item)
                End If
            Next

            Return result
        End Function


#End Region

    End Class

End Namespace
