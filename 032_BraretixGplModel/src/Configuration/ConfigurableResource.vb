' Abstract base for resources that can be switched on or off, saved or cancelled, and pushed to a
' device platform, either directly or as a queued background task. Save, cancel, device read and
' device configuration can each be passed on to the resources this one points to as relationship
' source. Users that implement IResourceDrivenContent have their content rebuilt from this
' resource when they are added or when UpdateResourceDrivenUsers runs, and are detached when
' removed. ResourceVersionInfo holds a version number and modification date and converts each to
' and from raw bytes.
Imports Braretix.Shared
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms

Imports System.Runtime
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Collections


Namespace Configuration
  <Serializable()>
  Public MustInherit Class ConfigurableResource
    Inherits ResourceUsageInfo

    Public MustOverride Sub Save()
    Public MustOverride Sub Cancel()

    Public Event ResourceDrivenUsersUpdateStarted(ByVal sender As Object, _
                                                  ByVal e As EventArgs)
    Public Event ResourceDrivenUsersUpdateFinished(ByVal sender As Object, _
                                                   ByVal e As EventArgs)

    <XmlElementName("EN")> Private m_Enabled As Boolean
    ''' <summary>
    ''' Excluded from serialization, and the serialization constructor below does not set it, so a
    ''' deserialized resource starts with this flag False.
    ''' </summary>
    <NonSerialized()> Private m_ForceDeviceConfiguration As Boolean

    Public Property Enabled() As Boolean
      Get
        Return Me.m_Enabled
      End Get
      Set(ByVal value As Boolean)
        Me.m_Enabled = value
      End Set
    End Property

    Friend Overrides ReadOnly Property CanBeSerialized() As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overridable ReadOnly Property IsConfigured() As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overridable Property ForceDeviceConfiguration() As Boolean
      Get
        Return Me.m_ForceDeviceConfiguration
      End Get
      Set(ByVal value As Boolean)
        Me.m_ForceDeviceConfiguration = value
      End Set
    End Property

    ''' <summary>
    ''' A newly created resource starts enabled; the deserialization constructor leaves m_Enabled
    ''' for the base to restore.
    ''' </summary>
    Protected Sub New(ByVal index As Integer)
      MyBase.New(index)
      Me.m_Enabled = True
    End Sub
    Protected Sub New(ByVal info As SerializationInfo, _
                      ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Public Overridable Sub ReadConfigurationFromDevice(ByVal platform As Platform)
    End Sub
    ''' <summary>
    ''' Only relationships in which this resource is the source are followed, and targets that are
    ''' not ConfigurableResource are skipped; the read is not performed on this resource itself.
    ''' </summary>
    Public Overridable Sub ReadConfigurationFromDeviceForRelations(ByVal platform As Platform)
      For Each relationship As ResourceRelationship In Me.GetRelationsAsSource()
        If TypeOf relationship.ToResource Is ConfigurableResource Then
          DirectCast(relationship.ToResource, ConfigurableResource).ReadConfigurationFromDevice(platform)
        End If
      Next
    End Sub

    Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, _
                                          ByVal context As StreamingContext)
      MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' A null Project does not stop the call here; only a project that is switching platforms does.
    ''' </summary>
    Public Sub ConfigureDevice(ByVal platform As Platform)
      If Me.Project IsNot Nothing AndAlso Me.Project.ChangingDevicePlatform Then Exit Sub

      ' The debugger is paused only when it is active and says it needs a pause before data is
      ' sent.
      Dim pauseDebugging As Boolean = (platform.Debugger.Active AndAlso platform.Debugger.RequiresPauseBeforeSendingData)

      If pauseDebugging Then
        platform.Debugger.PauseDebugging()
      End If
      Try
        Me.InternalConfigureDevice(platform)

        ' The force flag is cleared only when InternalConfigureDevice returns normally; if it
        ' throws, the flag keeps its value, while the Finally block still resumes a paused
        ' debugger.
        Me.ForceDeviceConfiguration = False
      Finally
        If pauseDebugging Then
          platform.Debugger.ResumeDebugging()
        End If
      End Try
    End Sub
    Protected Overridable Sub InternalConfigureDevice(ByVal platform As Platform)

    End Sub
    ''' <summary>
    ''' Returns Nothing in three cases: no project, a platform change in progress, or a platform
    ''' without background support. In the last case configuration has already run synchronously, so
    ''' callers must not read Nothing as failure.
    ''' </summary>
    Public Overridable Function ConfigureDeviceAsync(ByVal platform As Platform) As ConfigureDeviceTask
      If Me.Project Is Nothing OrElse Me.Project.ChangingDevicePlatform Then Return Nothing

      If Not platform.SupportsBackgroundOperations Then
        Me.ConfigureDevice(platform)
        Return Nothing
      Else
        Dim task As New ConfigureDeviceTask(Me, platform)
        Me.ResourceManager.Project.TaskManager.AddTask(task)

        Return task
      End If
    End Function
    Public Overridable Sub ConfigureDeviceForRelations(ByVal platform As Platform)
      For Each relationship As ResourceRelationship In Me.GetRelationsAsSource()
        If TypeOf relationship.ToResource Is ConfigurableResource Then
          DirectCast(relationship.ToResource, ConfigurableResource).ConfigureDevice(platform)
        End If
      Next
    End Sub

    Public Overridable Sub ValidateConfiguration(ByVal platform As Platform)

    End Sub

    Public Overridable Sub CopyTo(ByVal resource As ConfigurableResource)

    End Sub
    Public Overridable Function CanCopyTo(ByVal resource As ConfigurableResource) As Boolean
      ' Requires the exact same runtime type, so a derived instance and its base type cannot copy
      ' to each other by default.
      Return (resource.GetType Is Me.GetType)
    End Function
    Public Sub CopyFrom(ByVal resource As ConfigurableResource)
      ' The source's CopyTo does the work, so the source's type decides how the copy happens.
      resource.CopyTo(Me)
    End Sub
    Public Function CanCopyFrom(ByVal resource As ConfigurableResource) As Boolean
      Return resource.CanCopyTo(Me)
    End Function

    ''' <summary>
    ''' Saves each configurable relation target but not this resource itself; CancelRelations below
    ''' follows the same rule for Cancel.
    ''' </summary>
    Public Overridable Sub SaveRelations()
      For Each relationship As ResourceRelationship In Me.GetRelationsAsSource()
        If TypeOf relationship.ToResource Is ConfigurableResource Then
          DirectCast(relationship.ToResource, ConfigurableResource).Save()
        End If
      Next
    End Sub
    Public Sub CancelRelations()
      For Each relationship As ResourceRelationship In Me.GetRelationsAsSource()
        If TypeOf relationship.ToResource Is ConfigurableResource Then
          DirectCast(relationship.ToResource, ConfigurableResource).Cancel()
        End If
      Next
    End Sub

    Protected Overrides Sub OnResourceUsersInserted(ByVal sender As Object, _
                                                    ByVal e As PowerListEventArgs(Of ResourceUserInfo))
      Dim resourceUser As ResourceUserInfo = e.Element
      If TypeOf resourceUser.User Is IResourceDrivenContent Then
        ' The user's content is rebuilt before the base class handles the insertion.
        Me.UpdateSingleResourceDrivenUser(CType(resourceUser.User, IResourceDrivenContent))
      End If

      MyBase.OnResourceUsersInserted(sender, e)
    End Sub
    Protected Overrides Sub OnResourceUsersRemoved(ByVal sender As Object, _
                                                   ByVal e As PowerListEventArgs(Of ResourceUserInfo))
      ' Here the base runs first and the detach follows, the reverse of the insertion order.
      MyBase.OnResourceUsersRemoved(sender, e)
      Dim resourceUser As ResourceUserInfo = e.Element
      If TypeOf resourceUser.User Is IResourceDrivenContent Then
        CType(resourceUser.User, IResourceDrivenContent).DeattachFromResource(Me)
      End If
    End Sub

    Protected Sub UpdateResourceDrivenUsers()
      ' Started and Finished always come as a pair, because Finished is raised in Finally even
      ' when a user's update throws partway through the loop.
      Me.OnResourceDrivenUsersUpdateStarted(EventArgs.Empty)
      Try

        Using e As IEnumerator(Of ResourceUserInfo) = Me.ResourceUsers.GetEnumerator
          While e.MoveNext
            Dim resourceUserInfo As ResourceUserInfo = e.Current
            If TypeOf resourceUserInfo.User Is IResourceDrivenContent Then
              Me.UpdateSingleResourceDrivenUser(CType(resourceUserInfo.User, IResourceDrivenContent))
            End If
          End While
        End Using
      Finally
        Me.OnResourceDrivenUsersUpdateFinished(EventArgs.Empty)
      End Try
    End Sub
    Private Sub UpdateSingleResourceDrivenUser(ByVal user As IResourceDrivenContent)
      ' Batching is used only for users that are Blocks attached to a document, so several changes
      ' made by UpdateContent reach the document as one batch.
      Dim userAsBlock As Block = TryCast(user, Block)
      If userAsBlock IsNot Nothing AndAlso _
         userAsBlock.Document IsNot Nothing Then
        userAsBlock.Document.BeginBatchUpdate()
      End If
      Try
        user.UpdateContent(Me)
      Finally
        ' Finish is called in Finally so every BeginBatchUpdate is matched even if UpdateContent
        ' throws.
        If userAsBlock IsNot Nothing AndAlso _
           userAsBlock.Document IsNot Nothing Then
          userAsBlock.Document.FinishBatchUpdate()
        End If
      End Try
    End Sub

    Private Sub OnResourceDrivenUsersUpdateStarted(ByVal e As EventArgs)
      RaiseEvent ResourceDrivenUsersUpdateStarted(Me, e)
    End Sub
    Private Sub OnResourceDrivenUsersUpdateFinished(ByVal e As EventArgs)
      RaiseEvent ResourceDrivenUsersUpdateFinished(Me, e)
    End Sub

  End Class


  Public Class ResourceVersionInfo

    Private m_ModificationDate As DateTime
    Private m_Version As Integer

    Public Property ModificationDate() As DateTime
      Get
        Return Me.m_ModificationDate
      End Get
      Set(ByVal value As DateTime)
        Me.m_ModificationDate = value
      End Set
    End Property
    Public Property Version() As Integer
      Get
        Return Me.m_Version
      End Get
      Set(ByVal value As Integer)
        Me.m_Version = value
      End Set
    End Property

    Public Sub New()

    End Sub
    Public Sub New(ByVal version As Integer, ByVal modificationDate As DateTime)
      Me.m_ModificationDate = modificationDate
      Me.m_Version = version
    End Sub

    Public Function GetDateBinary() As Byte()
      ' ToBinary gives an Int64, turned into 8 bytes in the machine's byte order; SetDateBinary
      ' reads the same 8 bytes back.
      Return BitConverter.GetBytes(Me.m_ModificationDate.ToBinary)
    End Function
    Public Sub SetDateBinary(ByVal binaryDate As Byte(), ByVal startIndex As Integer)
      Dim bytes(7) As Byte
      ' Exactly 8 bytes are taken from startIndex, so the source array must hold at least
      ' startIndex + 8 bytes or Array.Copy throws.
      Array.Copy(binaryDate, startIndex, bytes, 0, 8)
      Try
        Me.m_ModificationDate = DateTime.FromBinary(BitConverter.ToInt64(bytes, 0))
      Catch ex As ArgumentException
        ' An Int64 that is not a valid binary date gives the minimum date instead of an error.
        Me.m_ModificationDate = DateTime.MinValue
      End Try
    End Sub

    Public Function GetVersionBinary() As Byte()
      Return BitConverter.GetBytes(Me.m_Version)
    End Function
    Public Sub SetVersionBinary(ByVal binaryVersion As Byte(), ByVal startIndex As Integer)
      Dim bytes(3) As Byte
      ' Four bytes from startIndex are read in machine byte order; on a little-endian machine the
      ' bytes 05 00 00 00 give version 5.
      Array.Copy(binaryVersion, startIndex, bytes, 0, 4)
      Me.m_Version = BitConverter.ToInt32(bytes, 0)
    End Sub

  End Class

End Namespace
