Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data
Imports System.IO
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Gpl.Model.Configuration.Bindings
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Compatibility
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Queries
Imports NLog

''' <summary>
''' Represents a GPL Project.
''' </summary>
''' <remarks>
''' A Project acts as a container for <seealso cref="Document">Documents</seealso>
''' that contain <seealso cref="Shape">Shapes</seealso>.
''' </remarks>
<Serializable()>
<TypeConverter(GetType(ObjectConverter))>
Public Class Project
  Inherits SerializableObject
  Implements INotifyPropertyChanged, IDisposable, ICloneable


  Public Const CurrentModelVersion As Integer = 2

  Private Shared _ProjectMigrationHandlerTypes As List(Of Type)

#Region "Private Data Members"

  <NonSerialized()> Private m_ViewModelManager As ViewModelManager

  ''' <summary>
  ''' The <seealso cref="ResourceManager"/> that contains project resources.
  ''' </summary>
  <XmlElementName("ResourceManager")>
  Private m_ResourceManager As ResourceManager

  ''' <summary>
  ''' The <seealso cref="VariableManager"/> that contains project variables.
  ''' </summary>
  <NonSerialized()>
  Private m_VariableManager As VariableManager

  <NonSerialized()>
  Private m_QueryManager As ProjectQueryManager

  <NonSerialized()>
  Private m_BindingManager As ProjectBindingManager


  ''' <summary>
  ''' The <seealso cref="ProjectProperties"/> that contain project properties.
  ''' </summary>
  <XmlElementName("Props")>
  Private m_Properties As ProjectProperties


  ''' <summary>
  ''' The <seealso cref="DocumentCollection"/> that contains documents owned by
  ''' this project.
  ''' </summary>
  <XmlElementName("Docs")>
  Private m_Documents As DocumentCollection

  <NonSerialized()>
  Private m_Deserializing As Boolean

  <NonSerialized()>
  Private m_ChangeNotificationsSuspended As Boolean

  <NonSerialized()>
  Private m_HasChanged As Boolean

  <NonSerialized()>
  Private m_DevicePlatform As Platform

  <NonSerialized()>
  Private m_ChangeService As ProjectComponentChangeService

  ''' <summary>
  ''' The <seealso cref="CustomEnumerationManager"/> for enumerations owned by this manager.
  ''' </summary>
  <NonSerialized()>
  Private m_CustomEnumerations As CustomEnumerationManager

  <NonSerialized()>
  Private m_WatchList As WatchList

  <NonSerialized()>
  Private m_TaskManager As TaskManager

  <NonSerialized()>
  Private m_ChangingDevicePlatform As Boolean

  ' Holds the list of the blocks/missing references. It is used
  ' To speed up the device compatibility and the solving of missing references.
  <NonSerialized()>
  Private m_MissingReferenceList As New List(Of MissingReferenceInfo)

  <NonSerialized()>
  Private Shared _MissingReferenceResolved As Boolean

  <NonSerialized()>
  Private m_TagManager As TagManager

  <NonSerialized()>
  Private m_ModelVersion As Integer

  <NonSerialized()>
  Private m_Password As String

  <NonSerialized()>
  Private m_IsDisposing As Boolean

  <NonSerialized()>
  Private m_IsDisposed As Boolean

#End Region ' Private Data Members

#Region "Public Properties"

  ''' <summary>
  ''' Gets the <seealso cref="ProjectQueryManager" /> that provides
  ''' queries for project information.
  ''' </summary>
  ''' <value>The <seealso cref="ProjectQueryManager" /> that provides
  ''' queries for project information.</value>
  <Browsable(False)>
  Public ReadOnly Property QueryManager As ProjectQueryManager
    Get
      Return m_QueryManager
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property ViewModelManager As ViewModelManager
    Get
      Return m_ViewModelManager
    End Get
  End Property


  ''' <summary>
  ''' Gets the <seealso cref="ProjectProperties"/> that contain this
  ''' project's properties.
  ''' </summary>
  ''' <value>The <seealso cref="ProjectProperties"/> that contain this
  ''' project's properties.</value>
  <Browsable(False)>
  Public ReadOnly Property Properties() As ProjectProperties
    Get
      Return m_Properties
    End Get
  End Property

  ''' <summary>
  ''' Gets the <seealso cref="DocumentCollection"/> that contains
  ''' <seealso cref="Document">Documents</seealso> owned by this project.
  ''' </summary>
  ''' <value>The <seealso cref="DocumentCollection"/> that contains
  ''' <seealso cref="Document">Documents</seealso> owned by this project.</value>
  <Browsable(False)>
  Public ReadOnly Property Documents() As DocumentCollection
    Get
      Return m_Documents
    End Get
  End Property

  ''' <summary>
  ''' Gets the <seealso cref="ResourceManager"/> that contains project resources.
  ''' </summary>
  <Browsable(False)>
  Public ReadOnly Property ResourceManager As ResourceManager
    Get
      Return m_ResourceManager
    End Get
  End Property

  ''' <summary>
  ''' Gets the <seealso cref="VariableManager"/> that contains project variables.
  ''' </summary>
  <Browsable(False)>
  Public ReadOnly Property VariableManager As VariableManager
    Get
      Return m_VariableManager
    End Get
  End Property


  <Browsable(False)>
  Public ReadOnly Property BindingManager As ProjectBindingManager
    Get
      Return m_BindingManager
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property InDeserializationProcess As Boolean
    Get
      Return m_Deserializing
    End Get
  End Property

  <Browsable(False)>
  Public Overridable ReadOnly Property ChangeNotificationsSuspended
    Get
      Return m_ChangeNotificationsSuspended
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property HasChanged As Boolean
    Get
      Return m_HasChanged
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property DevicePlatform As Platform
    Get
      Return m_DevicePlatform
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property WatchList As WatchList
    Get
      If m_WatchList Is Nothing Then
        m_WatchList = New WatchList(Me)
      End If
      Return m_WatchList
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property TaskManager As TaskManager
    Get
      Return m_TaskManager
    End Get
  End Property

#End Region ' Public Properties

#Region "Project Properties"

  ''' <summary>
  ''' Gets/Sets the name of this project.
  ''' </summary>
  <DCDescription("Project_Name_DescriptionAttribute")>
  <DCCategory("General_CategoryAttribute_Design")>
  <ParenthesizePropertyName(True)>
  Public Property Name As String
    Get
      Return m_Properties.Name
    End Get

    Set(ByVal value As String)
      If m_Properties.Name <> value Then
        Dim prev As String = m_Properties.Name
        m_Properties.Name = value.Trim()
        OnPropertyChanged(New PropertyChangedEventArgs(Me, "Name", prev, m_Properties.Name))
      End If
    End Set
  End Property


  'This project identifier will be used to reference project in library properties
  <DCDescription("Project_Identifier_DescriptionAttribute")>
  <DCCategory("General_CategoryAttribute_Information")>
  <DefaultValue("")>
  Public Property Identifier As String
    Get
      Return m_Properties.Identifier
    End Get
    Set(ByVal value As String)
      If m_Properties.Identifier <> value Then
        Dim prev As String = m_Properties.Identifier
        If String.IsNullOrEmpty(value) Then
          value = Project.GenerateIdentifier()
        End If
        m_Properties.Identifier = value
        OnPropertyChanged(New PropertyChangedEventArgs(Me, "Identifier", prev, m_Properties.Identifier))
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets/Sets the project author.
  ''' </summary>
  <DCDescription("Project_Author_DescriptionAttribute")>
  <DCCategory("General_CategoryAttribute_Information")>
  Public Property Author As String
    Get
      Return m_Properties.Author
    End Get

    Set(ByVal value As String)
      If m_Properties.Author <> value Then
        Dim prev As String = m_Properties.Author
        m_Properties.Author = value
        OnPropertyChanged(New PropertyChangedEventArgs(Me, "Author", prev, m_Properties.Author))
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets the project's creation date.
  ''' </summary>
  <DCDescription("Project_CreationDate_DescriptionAttribute")>
  <DCCategory("General_CategoryAttribute_Information")>
  Public ReadOnly Property CreationDate As DateTime
    Get
      Return m_Properties.CreationDate
    End Get
  End Property

  ''' <summary>
  ''' Gets the project's last modification date.
  ''' </summary>
  <DCDescription("Project_LastModificationDate_DescriptionAttribute")>
  <DCCategory("General_CategoryAttribute_Information")>
  Public ReadOnly Property LastModificationDate As DateTime
    Get
      Return m_Properties.LastModificationDate
    End Get
  End Property

  ''' <summary>
  ''' Gets the name of the user that has made the last modification.
  ''' </summary>
  <DCDescription("The name of the user that has made the last modification.")>
  <DCCategory("General_CategoryAttribute_Information")>
  Public ReadOnly Property LastModificationBy As String
    Get
      Return m_Properties.LastModificationBy
    End Get
  End Property

  ''' <summary>
  ''' Gets the name of the computer on which the last modification has been made.
  ''' </summary>
  <DCDescription("The name of the computer on which the last modification has been made.")>
  <DCCategory("General_CategoryAttribute_Information")>
  Public ReadOnly Property LastModificationComputerName As String
    Get
      Return Me.Properties.LastModificationComputerName
    End Get
  End Property

  ''' <summary>
  ''' Gets/Sets the project's description.
  ''' </summary>
  <DCDescription("Project_Description_DescriptionAttribute")>
  <DCCategory("General_CategoryAttribute_Information")>
  <DefaultValue("")>
  <Editor(GetType(System.ComponentModel.Design.MultilineStringEditor), GetType(System.Drawing.Design.UITypeEditor))>
  Public Property Description As String
    Get
      Return m_Properties.Description
    End Get

    Set(ByVal value As String)
      If m_Properties.Description <> value Then
        Dim prev As String = m_Properties.Description
        m_Properties.Description = value
        OnPropertyChanged(New PropertyChangedEventArgs(Me, "Description", prev, m_Properties.Description))
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets/Sets the project's version.
  ''' </summary>
  <DCDescription("Project_Version_DescriptionAttribute")>
  <DCCategory("General_CategoryAttribute_Information")>
  <DefaultValue("")>
  Public Property Version As String
    Get
      Return m_Properties.Version
    End Get

    Set(ByVal value As String)
      If m_Properties.Version <> value Then
        Dim prev As String = m_Properties.Version
        m_Properties.Version = value
        OnPropertyChanged(New PropertyChangedEventArgs(Me, "Version", prev, m_Properties.Version))
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets/Sets the selected controller type.
  ''' </summary>
  <DCDescription("Project_ControllerType_DescriptionAttribute")>
  <DCCategory("General_CategoryAttribute_Information")>
  <DefaultValue("")>
  Public Property ControllerType As String
    Get
      Return m_Properties.ControllerType
    End Get

    Set(value As String)
      If m_Properties.ControllerType <> value Then
        Dim prev As String = m_Properties.ControllerType
        m_Properties.ControllerType = value
        OnPropertyChanged(New PropertyChangedEventArgs(Me, "ControllerType", prev, m_Properties.ControllerType))
      End If
    End Set
  End Property

  ''' <summary>
  ''' Gets/Sets the <seealso cref="MeasurementSystem"/> used by this project.
  ''' </summary>
  <DCDescription("Project_MeasurementSystem_DescriptionAttribute")>
  <DCCategory("General_CategoryAttribute_Design")>
  <DefaultValue(GetType(MeasurementSystem), "Metric")>
  Public Property MeasurementSystem As MeasurementSystem
    Get
      Return m_Properties.MeasurementSystem
    End Get
    Set(value As MeasurementSystem)
      If value <> m_Properties.MeasurementSystem Then
        m_Properties.MeasurementSystem = value

        ' Notify any convertible shape that the project measurement system has changed.
        Dim convertibleList As List(Of Shapes.Shape) =
          GetShapesOfType(GetType(IMeasurementConvertible))
        For Each item As IMeasurementConvertible In convertibleList
          item.MeasurementSystem = value
        Next

        NotifyProjectChanged()

        If DevicePlatform IsNot Nothing AndAlso TypeOf DevicePlatform.Device Is ISupportsMeasurementSystem Then
          CType(DevicePlatform.Device, ISupportsMeasurementSystem).ChangeMeasurementSystem(value)
        End If

        If ResourceManager IsNot Nothing Then
          ResourceManager.NotifyMeasurementSystemChanged(value)
        End If

        OnMeasurementSystemChanged(EventArgs.Empty)
      End If
    End Set
  End Property

#End Region ' Project Properties

#Region "Project Components"

  <Browsable(False)>
  Public ReadOnly Property ChangeService As ProjectComponentChangeService
    Get
      Return m_ChangeService
    End Get
  End Property


  <Browsable(False)>
  Public ReadOnly Property CustomEnumerations As CustomEnumerationManager
    Get
      If m_CustomEnumerations Is Nothing Then
        m_CustomEnumerations = New CustomEnumerationManager()
      End If
      Return m_CustomEnumerations
    End Get
  End Property

#End Region

#Region "Other Properties"

  <Browsable(False)>
  Public ReadOnly Property ExternalAssemblies As List(Of Assembly)
    Get
      Dim assemblyList As New List(Of Assembly)

      For Each shapeObj As Shapes.Shape In GetShapesOfType(GetType(Block), True, True)
        Dim b As Block = CType(shapeObj, Block)

        If Not TypeOf b Is UnknownBlock AndAlso b.Category >= BlockCategory.User AndAlso
          Not assemblyList.Contains(shapeObj.GetType().Assembly) Then
          assemblyList.Add(shapeObj.GetType().Assembly)
        End If
      Next
      Return assemblyList
    End Get
  End Property


  ''' <summary>
  ''' Gets the list of unresolved references.
  ''' </summary>
  ''' <value>The list of unresolved references.</value>
  <Browsable(False)>
  Public ReadOnly Property MissingReferenceList As List(Of MissingReferenceInfo)
    Get
      Return m_MissingReferenceList
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property ChangingDevicePlatform As Boolean
    Get
      Return Me.m_ChangingDevicePlatform
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property TagManager As TagManager
    Get
      If (m_TagManager Is Nothing) Then
        m_TagManager = New TagManager()
      End If
      Return m_TagManager
    End Get
  End Property

  <Browsable(False)>
  Public ReadOnly Property ModelVersion As Integer
    Get
      Return m_ModelVersion
    End Get
  End Property

  <Browsable(False)>
  Public Property Password As String
    Get
      Return m_Password
    End Get
    Set(ByVal value As String)
      If m_Password <> value Then
        Dim prev As String = m_Password
        m_Password = value
        OnPropertyChanged(New PropertyChangedEventArgs(Me, "Password", prev, m_Password))
      End If
    End Set
  End Property

  Public ReadOnly Property PasswordProtected As Boolean
    Get
      Return Not String.IsNullOrEmpty(m_Password)
    End Get
  End Property

#End Region ' Other Properties


  ''' <summary>
  ''' Gets whether this object is being disposed.
  ''' </summary>
  ''' <value><c>True</c> if this object is being disposed; otherwise, <c>False</c>.</value>
  <Browsable(False)>
  Public ReadOnly Property IsDisposing As Boolean
    Get
      Return m_IsDisposing
    End Get
  End Property

  ''' <summary>
  ''' Gets whether this object has been disposed.
  ''' </summary>
  ''' <value><c>True</c> if this object has been disposed; otherwise, <c>False</c>.</value>
  <Browsable(False)>
  Public ReadOnly Property IsDisposed As Boolean
    Get
      Return m_IsDisposed
    End Get
  End Property

#Region "Events"

  ''' <summary>
  ''' Raised when this object is being disposed.
  ''' </summary>
  Public Event Disposing(sender As Object, e As EventArgs)

  ''' <summary>
  ''' Raised when this object has been disposed.
  ''' </summary>
  Public Event Disposed(sender As Object, e As EventArgs)

  ''' <summary>
  ''' Raised when a <seealso cref="IDocument"/> has been added to this object.
  ''' </summary>
  Public Event DocumentAdded(sender As Object, e As DocumentEventArgs)

  ''' <summary>
  ''' Raised when a <seealso cref="IDocument"/> has been removed from this object.
  ''' </summary>
  Public Event DocumentRemoved(sender As Object, e As DocumentEventArgs)

  ''' <summary>
  ''' Raised when a <seealso cref="Shape"/> is about to
  ''' be added to a document in the this object.
  ''' </summary>
  Public Event ShapeAdding(sender As Object, e As CancelShapeEventArgs)

  ''' <summary>
  ''' Raised when a <seealso cref="Shape"/> has
  ''' been added to a document in the this object.
  ''' </summary>
  Public Event ShapeAdded(sender As Object, e As ShapeEventArgs)


  ''' <summary>
  ''' Raised when a <seealso cref="Shape"/> is about to
  ''' be removed from a document in the this object.
  ''' </summary>
  Public Event ShapeRemoving(sender As Object, e As CancelShapeEventArgs)

  ''' <summary>
  ''' Raised when a <seealso cref="Shape"/> has been
  ''' removed from a document in the this object.
  ''' </summary>
  Public Event ShapeRemoved(sender As Object, e As ShapeEventArgs)

  ''' <summary>
  ''' Raised when a <seealso cref="Link"/> is created on any block in the project.
  ''' </summary>
  Public Event LinkCreated(sender As Object, e As LinkCreatedEventArgs)

  ''' <summary>
  ''' Raised when a <seealso cref="Link"/> is removed from any block in the project.
  ''' </summary>
  Public Event LinkRemoved(sender As Object, e As LinkRemovedEventArgs)


  ''' <summary>
  ''' Raised when a project's property has changed.
  ''' </summary>
  Public Event PropertyChanged As INotifyPropertyChanged.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


  Public Event MeasurementSystemChanged(sender As Object, e As EventArgs)

  Public Event ProjectChanged(sender As Object, e As EventArgs)

  Public Event DevicePlatformChanged(sender As Object, e As EventArgs)

  ''' <summary>
  ''' Raised just before this object is serialized to a file.
  ''' </summary>
  Public Event Serializing(sender As Object, e As EventArgs)


  ''' <summary>
  ''' Raised just after this object has been serialized to a file.
  ''' </summary>
  Public Event Serialized(sender As Object, e As EventArgs)

  ''' <summary>
  ''' Raised before a project is resolved, if needed.
  ''' </summary>
  Public Shared Event ProjectResolving(sender As Object, e As CancelEventArgs)

  ''' <summary>
  ''' Raised after a project is resolved, if needed.
  ''' </summary>
  Public Shared Event ProjectResolved(sender As Object, e As EventArgs)

#End Region ' Events

#Region "Constructors/Destructors"

  ''' <summary>
  ''' Creates a new <seealso cref="Project"/> instance.
  ''' </summary>
  Public Sub New()
    m_Properties = New ProjectProperties()
    m_Documents = New DocumentCollection()
    m_QueryManager = New ProjectQueryManager(Me)
    m_ResourceManager = New ResourceManager(Me)
    m_VariableManager = New VariableManager(Me)
    m_BindingManager = New ProjectBindingManager(Me)
    m_ChangeService = New ProjectComponentChangeService(Me)
    m_TaskManager = New TaskManager(Me)
    m_ViewModelManager = New ViewModelManager(Me)
    AddHandler m_Documents.Inserted, AddressOf OnDocumentInserted
    AddHandler m_Documents.Removed, AddressOf OnDocumentRemoved
  End Sub

  ''' <summary>
  ''' Creates a new <seealso cref="Project"/> instance from a
  ''' <seealso cref="SerializationInfo">state object</seealso> that
  ''' is being deserialized.
  ''' </summary>
  ''' <param name="info">The <seealso cref="SerializationInfo"/>holding the state of the object being deserialized.</param>
  ''' <param name="context">The <seealso cref="StreamingContext"/>  containing the source of 
  ''' the serialized stream associated with the object.</param>
  Protected Sub New(info As SerializationInfo, context As StreamingContext)
    MyBase.New(info, context)
    m_Deserializing = True
    m_ChangeService = New ProjectComponentChangeService(Me)
    m_QueryManager = New ProjectQueryManager(Me)
    m_TaskManager = New TaskManager(Me)
    m_ViewModelManager = New ViewModelManager(Me)
  End Sub

#End Region ' Constructors/Destructors

#Region "Public Methods"

  ''' <summary>
  ''' Creates a copy of this object.
  ''' </summary>
  ''' <returns>A <seealso cref="Project"/> containing a copy of this object.</returns>
  Public Function Clone() As Object Implements ICloneable.Clone
    Try
      LogManager.GetLogger("PlatformTraceSource").Trace("Cloning project...")
      Using buffer As New MemoryStream()
        LogManager.GetLogger("PlatformTraceSource").Trace("Copying project to stream...")

        'Need to save project for cloning in order to not deploy
        Me.SaveToStream(buffer, False, False)

        LogManager.GetLogger("PlatformTraceSource").Trace("Project successfully copied to stream.")

        LogManager.GetLogger("PlatformTraceSource").Trace("Reading back project copy from stream...")
        buffer.Seek(0, IO.SeekOrigin.Begin)
        Dim projectCopy As Project = Project.FromStream(buffer)
        LogManager.GetLogger("PlatformTraceSource").Trace("Project copy successfully read from stream.")
        Return projectCopy
      End Using
    Catch ex As Exception
      LogManager.GetLogger("PlatformTraceSource").Error("Failed cloning project.", ex)
      Throw
    Finally
      LogManager.GetLogger("PlatformTraceSource").Trace("Done cloning project.")
    End Try
  End Function

  ''' <summary>
  ''' Releases the resources used by this object.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    If Not Me.IsDisposing AndAlso Not Me.IsDisposed Then
      Try
        m_IsDisposing = True
        RaiseEvent Disposing(Me, EventArgs.Empty)

        If m_TaskManager IsNot Nothing Then
          m_TaskManager.Stop()
          m_TaskManager.Dispose()
        End If

        If m_VariableManager IsNot Nothing Then
          m_VariableManager.Dispose()
          m_VariableManager = Nothing
        End If

        If m_ViewModelManager IsNot Nothing Then
          m_ViewModelManager.Dispose()
        End If

      Finally
        m_IsDisposed = True
        RaiseEvent Disposed(Me, EventArgs.Empty)
      End Try
    End If
  End Sub


  ''' <summary>
  ''' Creates a new <seealso cref="Project"/> instance using the project information stored in the
  ''' specified file.
  ''' </summary>
  ''' <param name="fileName">The name of the file containing the project.</param>
  ''' <returns>A <seealso cref="Project"/> containing the information stored
  ''' in the file the specified pathname.</returns>
  Public Shared Function FromFile(fileName As String) As Project
    Using fileStream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
      Return FromStream(fileStream)
    End Using
  End Function

  ''' <summary>
  ''' Creates a new <seealso cref="Project"/> instance using the project information stored in the
  ''' specified file and the specified serialization format.
  ''' </summary>
  ''' <param name="fileName">The name of the file containing the project.</param>
  ''' <param name="format">The <seealso cref="SerializationFormat"/> of the file to open.</param>
  ''' <returns>A <seealso cref="Project"/> containing the information stored
  ''' in the file the specified pathname.</returns>
  Public Shared Function FromFile(fileName As String, format As SerializationFormat) As Project
    Using fileStream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
      Return FromStream(fileStream, format)
    End Using
  End Function

  ''' <summary>
  ''' Resolves this project using the device's platform.
  ''' </summary>
  ''' <param name="platform">The <seealso cref="Platform"/> to use to resolve this project.</param>
  ''' <returns>The successfully resolved <seealso cref="Project"/> otherwise a <seealso cref="Project"/>
  ''' containing the maximum number of resolved shapes but without updated references since it is already loaded</returns>
  Private Function Resolve(ByVal stream As Stream, ByVal platform As Platform, ByVal unresolvableAssemblies As List(Of String)) As Project
    If platform Is Nothing Then
      Return Me
    End If

    ' Filter out unresolvable assemblies.
    ' List the extensions required by this project.
    Dim refAssemblyList As New List(Of String)
    For Each m As MissingReferenceInfo In Me.MissingReferenceList
      Dim refAssemblyName As String = m.GetMissingAssemblyName()
      If Not String.IsNullOrEmpty(refAssemblyName) AndAlso
        Not unresolvableAssemblies.Contains(refAssemblyName) Then
        refAssemblyList.Add(refAssemblyName)
      End If
    Next

    If refAssemblyList.Count > 0 OrElse (refAssemblyList.Count = 0 AndAlso unresolvableAssemblies.Count = 0) Then
      LogManager.GetLogger("PlatformTraceSource").Info(
        String.Format(My.Resources.Model_Strings.Project_Resolution_MissingReferenceFound, refAssemblyList.Count))
    End If

    If refAssemblyList.Count = 0 Then
      Return Me
    End If

    ' Request each missing reference from the device platform.
    For Each refName As String In refAssemblyList
      Dim refInfo As New MissingExtensionReference(refName & "." & GeneralSettings.ToolboxFileExtension, GeneralSettings.ToolboxRunTimeDirectory)

      Dim data() As Byte = platform.GetReferenceFileData(refInfo)

      If data IsNot Nothing AndAlso data.Length > 0 Then
        ' Load the file and add it to the missing reference
        refInfo.LoadFromData(data)
        _MissingReferenceResolved = True

        LogManager.GetLogger("PlatformTraceSource").Info(
          String.Format(My.Resources.Model_Strings.Project_Resolution_MissingReference_Downloaded, refInfo.Name))

      Else
        LogManager.GetLogger("PlatformTraceSource").Error(refInfo.Name & " could not be found on the server.")
        ErrorManager.LogMessage(refInfo.Name & " could not be found on the server.", "Project references", MessageSeverity.Error)
      End If
    Next

    Dim resolvedProject As Project = Nothing

    If stream.CanSeek Then
      stream.Position = 0
      resolvedProject = Project.FromStream(stream)
    End If

    ' Add all unresolved assemblies to the list of unresolvable assemblies.
    For Each m As MissingReferenceInfo In resolvedProject.MissingReferenceList
      Dim refAssemblyName As String = m.GetMissingAssemblyName()
      If Not String.IsNullOrEmpty(refAssemblyName) AndAlso
        refAssemblyList.Contains(refAssemblyName) Then
        unresolvableAssemblies.Add(refAssemblyName)
      End If
    Next

    Return resolvedProject.Resolve(stream, platform, unresolvableAssemblies)
  End Function

  Public Shared Function FromStreamAndResolve(stream As Stream, platform As Platform) As Project
    Return CType(ResolveProjectStream(Project.FromStream(stream), stream, platform), Project)
  End Function

  Private Shared Function ResolveProjectStream(project As Project, stream As Stream, platform As Platform) As Object
    Dim mode As ProjectResolutionMode = ProjectResolutionContextInjectionMonitor.GetCurrentContextResolutionMode()

    If Not mode = ProjectResolutionMode.NoResolution Then
      Dim cancelArgs As New CancelEventArgs(False)

      If project.MissingReferenceList.Count > 0 Then

        OnProjectResolving(cancelArgs)

        If Not cancelArgs.Cancel Then
          Try
            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.Project_Resolution_Started)
            _MissingReferenceResolved = False
            Dim unresolvableAssemblies As New List(Of String)
            project = project.Resolve(
            stream,
            platform,
            unresolvableAssemblies)

            If _MissingReferenceResolved Then
              OnProjectResolved(New EventArgs)
            End If

            LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.Project_Resolution_Finished)
            If unresolvableAssemblies.Count > 1 Then
              LogManager.GetLogger("PlatformTraceSource").[Error](unresolvableAssemblies.Count & " project references have not been resolved")
            ElseIf unresolvableAssemblies.Count = 1 Then
              LogManager.GetLogger("PlatformTraceSource").[Error](unresolvableAssemblies.Count & " project reference has not been resolved")
            End If
          Catch ex As Exception
            ErrorManager.LogError(ex, "Project could not be resolved. The error was: ")
          End Try
        End If
      End If
    End If

    Return project
  End Function

  ''' <summary>
  ''' Creates a new <seealso cref="Project"/> instance using the project information stored in the
  ''' specified <seealso cref="Stream">stream</seealso>.
  ''' </summary>
  ''' <param name="stream">The <seealso cref="Stream"/> containing the project.</param>
  ''' <returns>A <seealso cref="Project"/> containing the information stored in
  ''' the specified stream.</returns>
  Public Shared Function FromStream(stream As Stream) As Project
    Dim project As Project = ProjectStreamManager.Instance.OpenProject(stream)
    project.m_Deserializing = False
    project.m_HasChanged = False
    Return project
  End Function

  ''' <summary>
  ''' Creates a new <seealso cref="Project"/> instance using the project information stored in the
  ''' specified <seealso cref="Stream">stream</seealso> and the specified serialization format.
  ''' </summary>
  ''' <param name="stream">The <seealso cref="Stream"/> containing the project.</param>
  ''' <param name="format">The <seealso cref="SerializationFormat"/> of the stream.</param>
  ''' <returns>A <seealso cref="Project"/> containing the information stored in
  ''' the specified stream.</returns>
  Public Shared Function FromStream(stream As Stream, format As SerializationFormat) As Project
    Dim project As Project = ProjectStreamManager.Instance.OpenProject(stream, format)
    project.m_Deserializing = False
    project.m_HasChanged = False
    Return project
  End Function


  ''' <summary>
  ''' Saves this project to the specified file.
  ''' </summary>
  ''' <param name="fileName">The name of the file in which to store this project.</param>
  Public Sub SaveToFile(fileName As String)
    SaveToFile(fileName, SerializationFormat.XmlZip, True)
  End Sub

  ''' <summary>
  ''' Saves this project to the specified file.
  ''' </summary>
  ''' <param name="fileName">The name of the file in which to store this project.</param>
  ''' <param name="includeExternalAssemblies">The <seealso cref="Boolean"/> value indicating if external assemblies must be saved with the project.</param>
  Public Sub SaveToFile(fileName As String, includeExternalAssemblies As Boolean)
    SaveToFile(fileName, SerializationFormat.XmlZip, includeExternalAssemblies)
  End Sub

  ''' <summary>
  ''' Saves this project to the specified file name using the specified
  ''' <seealso cref="SerializationFormat">format</seealso>.
  ''' </summary>
  ''' <param name="fileName">The name of the file in which to store this project.</param>
  ''' <param name="format">The <seealso cref="SerializationFormat"/> to use to save this project.</param>
  Public Sub SaveToFile(fileName As String, format As SerializationFormat)
    SaveToFile(fileName, format, True)
  End Sub

  ''' <summary>
  ''' Saves this project to the specified file name using the specified
  ''' <seealso cref="SerializationFormat">format</seealso>.
  ''' </summary>
  ''' <param name="fileName">The name of the file in which to store this project.</param>
  ''' <param name="format">The <seealso cref="SerializationFormat"/> to use to save this project.</param>
  ''' <param name="includeExternalAssemblies">The <seealso cref="Boolean"/> value indicating if external assemblies must be saved with the project.</param>
  Public Sub SaveToFile(fileName As String, format As SerializationFormat, includeExternalAssemblies As Boolean)
    Dim stream As New FileStream(fileName, FileMode.Create)
    Me.SaveToStream(stream, True, format, includeExternalAssemblies)

    Try
      stream.Close()
      stream.Dispose()
    Catch ex As Exception
      ErrorManager.LogError(ex)
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Saves this project to the specified <seealso cref="Stream">stream</seealso>.
  ''' </summary>
  ''' <param name="stream">The <seealso cref="Stream"/> to save to.</param>
  ''' <param name="savingProject">Set to <c>True</c> to save a project file or
  ''' <c>False</c> to save a project copy (ex: when cloning project); no
  ''' project changed events will be raised if set to <c>False</c>.</param>
  Public Sub SaveToStream(stream As Stream, savingProject As Boolean)
    SaveToStream(stream, savingProject, SerializationFormat.XmlZip, False)
  End Sub

  ''' <summary>
  ''' Saves this project to the specified <seealso cref="Stream">stream</seealso>.
  ''' </summary>
  ''' <param name="stream">The <seealso cref="Stream"/> to save to.</param>
  ''' <param name="savingProject">Set to <c>True</c> to save a project file or
  ''' <c>False</c> to save a project copy (ex: when cloning project); no
  ''' project changed events will be raised if set to <c>False</c>.</param>
  ''' <param name="includeExternalAssemblies">The <seealso cref="Boolean"/> value indicating if external assemblies must be saved with the project.</param>
  Public Sub SaveToStream(stream As Stream, savingProject As Boolean, includeExternalAssemblies As Boolean)
    SaveToStream(stream, savingProject, SerializationFormat.XmlZip, includeExternalAssemblies)
  End Sub

  ''' <summary>
  ''' Saves this project to the specified <seealso cref="Stream">stream</seealso>
  ''' using the specified <seealso cref="SerializationFormat">format</seealso>.
  ''' </summary>
  ''' <param name="stream">The <seealso cref="Stream"/> to save to.</param>
  ''' <param name="savingProject">Set to <c>True</c> to save a project file or
  ''' <c>False</c> to save a project copy (ex: when cloning project); no
  ''' project changed events will be raised if set to <c>False</c>.</param>
  ''' <param name="format">The <seealso cref="SerializationFormat"/> to use to save this project.</param>
  Public Sub SaveToStream(stream As Stream, savingProject As Boolean, format As SerializationFormat)
    SaveToStream(stream, savingProject, format, False)
  End Sub

  ''' <summary>
  ''' Saves this project to the specified <seealso cref="Stream">stream</seealso>
  ''' using the specified <seealso cref="SerializationFormat">format</seealso>.
  ''' </summary>
  ''' <param name="stream">The <seealso cref="Stream"/> to save to.</param>
  ''' <param name="savingProject">Set to <c>True</c> to save a project file or
  ''' <c>False</c> to save a project copy (ex: when cloning project); no
  ''' project changed events will be raised if set to <c>False</c>.</param>
  ''' <param name="format">The <seealso cref="SerializationFormat"/> to use to save this project.</param>
  ''' <param name="includeExternalAssemblies">The <seealso cref="Boolean"/> value indicating if external assemblies must be saved with the project.</param>
  Public Sub SaveToStream(stream As Stream, savingProject As Boolean, format As SerializationFormat, includeExternalAssemblies As Boolean)
    If ResourceManager IsNot Nothing AndAlso DevicePlatform IsNot Nothing Then
      ResourceManager.RemoveUnsupportedResources(DevicePlatform, True)
    End If

    OnSerializing(EventArgs.Empty)
    Try
      Properties.LastModificationDate = DateTime.Now
      ProjectStreamManager.Instance.SaveProject(stream, Me, format, includeExternalAssemblies)

      If savingProject Then
        m_HasChanged = False
        OnProjectChanged(EventArgs.Empty)
      End If
      OnSerialized(EventArgs.Empty)
    Catch ex As Exception
      ErrorManager.LogError(ex)
      Throw
    End Try
  End Sub

#End Region ' Public Methods

#Region "Private Methods"

  Private Sub OnDocumentInserted(sender As Object, e As PowerListEventArgs(Of IDocument))
    If Not InDeserializationProcess Then
      e.Element.SetProject(Me)
      RaiseEvent DocumentAdded(Me, New DocumentEventArgs(e.Element))
      NotifyProjectChanged()
    End If
  End Sub

  Private Sub OnDocumentRemoved(sender As Object, e As PowerListEventArgs(Of IDocument))
    RaiseEvent DocumentRemoved(Me, New DocumentEventArgs(e.Element))
    If TypeOf e.Element Is IDrawingDocument Then
      TagManager.UnregisterTagsOfDocument(CType(e.Element, IDrawingDocument))
    End If
    NotifyProjectChanged()
    e.Element.SetProject(Nothing)
  End Sub

  Friend Sub OnShapeAdding(e As CancelShapeEventArgs)
    RaiseEvent ShapeAdding(Me, e)
  End Sub

  Friend Sub OnShapeAdded(e As ShapeEventArgs)
    RaiseEvent ShapeAdded(Me, e)
  End Sub

  Friend Sub OnShapeRemoving(e As CancelShapeEventArgs)
    RaiseEvent ShapeRemoving(Me, e)
  End Sub

  Friend Sub OnShapeRemoved(e As ShapeEventArgs)
    RaiseEvent ShapeRemoved(Me, e)
  End Sub

  Friend Sub OnLinkCreated(e As LinkCreatedEventArgs)
    RaiseEvent LinkCreated(Me, e)
  End Sub

  Friend Sub OnLinkRemoved(e As LinkRemovedEventArgs)
    RaiseEvent LinkRemoved(Me, e)
  End Sub

  Protected Overrides Sub OnAfterDeserialization(info As System.Runtime.Serialization.SerializationInfo)
    ' All documents need to have a reference back to this project.
    ' Some documents rely on the collection root change event to notify children
    ' of a change in the project.
    Using docEnum As IEnumerator(Of IDocument) = m_Documents.GetEnumerator()
      Do While docEnum.MoveNext()
        docEnum.Current.SetProject(Me)
      Loop
    End Using

    AddHandler m_Documents.Inserted, AddressOf OnDocumentInserted
    AddHandler m_Documents.Removed, AddressOf OnDocumentRemoved
  End Sub

  Public Sub SuspendChangeNotifications()
    m_ChangeNotificationsSuspended = True
  End Sub

  Public Sub ResumeChangeNotifications()
    m_ChangeNotificationsSuspended = False
  End Sub

  Public Sub NotifyProjectChanged()
    If (Not m_ChangeNotificationsSuspended) AndAlso (Not m_HasChanged) Then
      m_HasChanged = True
      OnProjectChanged(EventArgs.Empty)
    End If
  End Sub

  Protected Overridable Sub OnMeasurementSystemChanged(e As EventArgs)
    RaiseEvent MeasurementSystemChanged(Me, e)
  End Sub

  Protected Overridable Sub OnProjectChanged(e As EventArgs)
    RaiseEvent ProjectChanged(Me, e)
  End Sub

  Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
    RaiseEvent PropertyChanged(Me, e)
    NotifyProjectChanged()
  End Sub

  Protected Overridable Sub OnDevicePlatformChanged(e As EventArgs)
    RaiseEvent DevicePlatformChanged(Me, e)
  End Sub

  Protected Overridable Sub OnSerializing(e As EventArgs)
    RaiseEvent Serializing(Me, e)
  End Sub

  Protected Overridable Sub OnSerialized(e As EventArgs)
    RaiseEvent Serialized(Me, e)
  End Sub

  Private Shared Sub OnProjectResolving(e As CancelEventArgs)
    RaiseEvent ProjectResolving(Nothing, e)
  End Sub

  Private Shared Sub OnProjectResolved(e As EventArgs)
    RaiseEvent ProjectResolved(Nothing, e)
  End Sub

  Public Sub SetDevicePlatform(platform As Platform)
    SetDevicePlatform(platform, True)
  End Sub


  Public Sub SetDevicePlatform(platform As Platform, assignDeviceMeasurementSystem As Boolean)
    m_ChangingDevicePlatform = True
    m_DevicePlatform = platform

    Try
      If platform IsNot Nothing Then
        m_ResourceManager.ChangeDevicePlatform(platform)

        For Each doc As IDocument In Documents
          If TypeOf doc Is IReceivePlatformChangeNotifications Then
            CType(doc, IReceivePlatformChangeNotifications).NotifyDevicePlatformChanged(EventArgs.Empty)
          End If
        Next doc

        ExecuteProjectMigration()

        ' All unsupported resources are automatically removed from the project.
        m_ResourceManager.RemoveUnsupportedResources(platform, True)
      End If

      OnDevicePlatformChanged(EventArgs.Empty)
    Finally
      m_ChangingDevicePlatform = False
    End Try
  End Sub

  ''' <summary>
  ''' Gets the list of shapes of the specified type.
  ''' </summary>
  ''' <param name="type">The <seealso cref="System.Type"/> to find.</param>
  ''' <returns>A <seealso cref="List(Of Shape)">list</seealso> of 
  ''' <seealso cref="Shape">shapes</seealso> of the specified type.</returns>
  Public Function GetShapesOfType(type As Type) As List(Of Shapes.Shape)
    Return GetShapesOfType(type, True, False)
  End Function

  Public Function GetShapesOfType(type As Type, recursive As Boolean) As List(Of Shapes.Shape)
    Dim shapeList As New List(Of Shape)
    For Each doc As IDocument In Documents
      If TypeOf doc Is IDrawingDocument Then
        GetShapesOfType(
          type,
          CType(doc, IDrawingDocument),
          recursive,
          False,
          shapeList)
      End If
    Next

    Return shapeList
  End Function

  Public Function GetShapesOfType(type As Type, recursive As Boolean, recursiveInNonUserBlock As Boolean) As List(Of Shapes.Shape)
    Dim shapeList As New List(Of Shape)
    For Each doc As IDocument In Documents
      If TypeOf doc Is IDrawingDocument Then
        GetShapesOfType(
          type,
          CType(doc, IDrawingDocument),
          recursive,
          recursiveInNonUserBlock,
          shapeList)
      End If
    Next

    Return shapeList
  End Function

  Private Sub GetShapesOfType(
    type As Type, fromDocument As IDrawingDocument,
    recursive As Boolean, recursiveInNonUserBlock As Boolean, shapeList As List(Of Shape))
    Dim gotoRecursive As Boolean

    For Each shape As Shape In fromDocument.Shapes
      If type.IsAssignableFrom(shape.GetType()) Then
        shapeList.Add(shape)
      End If

      gotoRecursive = False
      If recursive AndAlso TypeOf shape Is IDrawingDocument Then
        If recursiveInNonUserBlock Then
          ' If yes we continue the search. Example search for Variable into Managed Shed code in a program block
          gotoRecursive = True

        ElseIf TypeOf shape Is CompositeBlock AndAlso
                 CType(shape, CompositeBlock).UserCustomizable Then
          ' Only user customizable composite blocks are searched.
          gotoRecursive = True
        End If
      End If

      ' If requested, traverse document inside shape and add block variables to list.
      If gotoRecursive Then
        GetShapesOfType(
          type, CType(shape, IDrawingDocument), recursive, recursiveInNonUserBlock, shapeList)
      End If
    Next shape
  End Sub

  Public Function GetDocumentFromPath(path As String, recurse As Boolean) As IDocument
    If String.IsNullOrEmpty(path) Then
      Return Nothing
    End If

    For Each doc As IDocument In Me.Documents
      Dim childDoc As IDocument = GetDocumentFromPath(doc, path, recurse)
      If childDoc IsNot Nothing Then
        Return childDoc
      End If
    Next

    Return Nothing
  End Function

  Private Function GetDocumentFromPath(
    doc As IDocument, path As String, recurse As Boolean) As IDocument

    Dim comp As CompositeBlock = TryCast(doc, CompositeBlock)
    If comp IsNot Nothing AndAlso Not comp.CanExposeInternalView Then
      ' If the block cannot expose its internal, ignore it (and therefore ignore recursion into it).
      Return Nothing
    End If

    If String.Equals(doc.Name, path) Then
      ' If the path is simply equal to the document name, use it.
      Return doc

    ElseIf Not recurse Then
      ' If we are not at the first iteration and we cannot recurse... do not continue.
      Return Nothing
    End If

    ' If we are here, we are looking for a document relative to the path of the 
    ' parent chain.
    Dim docPath As String = doc.Name & "/"
    If Not path.StartsWith(docPath) Then
      ' This document is not in the parent path, ignore it.
      Return Nothing
    End If

    ' Remove the parent path from the path.
    Dim refPath As String = path.Substring(docPath.Length, path.Length - docPath.Length)

    ' If we are a drawing document, search for the children and continue.
    Dim drawDoc As IDrawingDocument = TryCast(doc, IDrawingDocument)
    If drawDoc IsNot Nothing Then
      For Each innerDoc As IDrawingDocument In drawDoc.Shapes.OfType(Of IDrawingDocument)()
        Dim innerComp As CompositeBlock = TryCast(innerDoc, CompositeBlock)
        If innerComp IsNot Nothing AndAlso Not innerComp.UserCustomizable Then
          ' Ignore blocks that are not user customizable (and their inner content).
          Continue For
        End If

        Dim resDoc As IDocument = GetDocumentFromPath(innerDoc, refPath, True)
        If resDoc IsNot Nothing Then
          Return resDoc
        End If
      Next innerDoc
    End If

    ' If we are here, no document could be associated with the path.
    Return Nothing
  End Function

#End Region ' Private Methods

#Region "Serialization Methods"

  ''' <summary>
  ''' Populates a <seealso cref="SerializationInfo"/> with the data needed
  ''' to serialize this object.
  ''' </summary>
  ''' <param name="info">The <seealso cref="SerializationInfo"/>holding the state of the object being serialized.</param>
  ''' <param name="context">The destination <seealso cref="StreamingContext"/> for this serialization.</param>
  Protected Overrides Sub GetObjectData(
    info As SerializationInfo, context As StreamingContext)
    MyBase.GetObjectData(info, context)

    ' Save custom enums
    If m_CustomEnumerations IsNot Nothing Then
      info.AddValue("CustomEnums", m_CustomEnumerations.Enumerations)
    End If

    m_ModelVersion = CurrentModelVersion

    info.AddValue("VariableManager", m_VariableManager)
    info.AddValue("BindingManager", m_BindingManager)
    info.AddValue("ModelVersion", m_ModelVersion)
    Dim passwordEncrypted As String = SimpleEncryptionManager.SimpleEncrypt(
      m_Password)
    info.AddValue("Password", passwordEncrypted)
  End Sub


  ''' <summary>
  ''' Sets the properties of this instance using the values
  ''' in a <seealso cref="SerializationInfo"/> instance.
  ''' </summary>
  ''' <param name="info">The <seealso cref="SerializationInfo"/> to retrieve
  ''' object data from.</param>
  Protected Overrides Sub SetObjectData(info As SerializationInfo)
    MyBase.SetObjectData(info)

    ' Retrieve the custom enumerations.
    Dim customEnumCol As EnumerationCollection = Nothing
    Dim customEnumsAvailable As Boolean = SerializationTools.TryGetElementInSerializationInfo(
      info, "CustomEnums", customEnumCol)
    If customEnumsAvailable Then
      m_CustomEnumerations = New CustomEnumerationManager(customEnumCol)
    End If

    Dim varMan As VariableManager = Nothing
    Dim varManAvailable As Boolean = SerializationTools.TryGetElementInSerializationInfo(
      info, "VariableManager", varMan)
    If varManAvailable Then
      m_VariableManager = varMan
    Else
      ' Make sure we create a variable manager if there isn't one, 
      ' otherwise the variables can't be defined.
      m_VariableManager = New VariableManager(Me)
    End If

    Dim bindingMan As ProjectBindingManager = Nothing
    Dim bindingManAvailable As Boolean = SerializationTools.TryGetElementInSerializationInfo(
      info, "BindingManager", bindingMan)
    If bindingManAvailable Then
      m_BindingManager = bindingMan
    Else
      ' Make sure we create a binding manager if there isn't one, 
      ' otherwise the bindings can't be defined.
      m_BindingManager = New ProjectBindingManager(Me)
    End If

    SerializationTools.TryGetElementInSerializationInfo(info, "ModelVersion", m_ModelVersion, 0)
    Dim passwordEncrypted As String = Nothing
    SerializationTools.TryGetElementInSerializationInfo(info, "Password", passwordEncrypted)
    m_Password = SimpleEncryptionManager.SimpleDecrypt(passwordEncrypted)
  End Sub

#End Region ' Serialization Methods

#Region "Project Migration"

  Public Shared Sub RegisterProjectMigrationHandler(sender As Object, value As Type)
    If value IsNot Nothing AndAlso GetType(IProjectMigrationHandler).IsAssignableFrom(value) Then
      If _ProjectMigrationHandlerTypes Is Nothing Then
        _ProjectMigrationHandlerTypes = New List(Of Type)
      End If

      If Not _ProjectMigrationHandlerTypes.Contains(value) Then
        _ProjectMigrationHandlerTypes.Add(value)
      End If
    End If
  End Sub

  Public Shared Sub UnregisterProjectMigrationHandler(value As Type)
    If _ProjectMigrationHandlerTypes IsNot Nothing Then
      _ProjectMigrationHandlerTypes.Remove(value)
    End If
  End Sub

  Public Shared Function GetProjectMigrationHandlers(project As Project) As List(Of IProjectMigrationHandler)
    Dim handlerList As New List(Of IProjectMigrationHandler)
    If _ProjectMigrationHandlerTypes IsNot Nothing Then
      For Each handlerType As Type In _ProjectMigrationHandlerTypes
        handlerList.Add(CType(Activator.CreateInstance(handlerType, project), IProjectMigrationHandler))
      Next
    End If
    Return handlerList
  End Function

  Public Sub ExecuteProjectMigration()
    ' Migrate only projects saved with an older model version.
    If ModelVersion <> CurrentModelVersion AndAlso
      _ProjectMigrationHandlerTypes IsNot Nothing AndAlso
      _ProjectMigrationHandlerTypes.Count > 0 Then

      For Each handler As IProjectMigrationHandler In GetProjectMigrationHandlers(Me)
        handler.Execute(Me)
      Next handler

    End If

  End Sub 'ExecuteProjectMigration

#End Region ' Project Migration

  ''' <summary>
  ''' Generate a new, unique identifier
  ''' </summary>
  ''' <returns>A new identifier in upper case.</returns>
  Public Shared Function GenerateIdentifier() As String
    Return Guid.NewGuid().ToString("D").ToUpper()
  End Function

End Class
