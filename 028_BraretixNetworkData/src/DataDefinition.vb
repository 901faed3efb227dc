Imports System.IO
Imports Braretix.[Shared].Tools
Imports Braretix.Network.Data.Services
Imports System.ComponentModel

#Region "Network object classes"

#Region "Base network definition classes"


''' <summary>
''' Allows creation of network objects without any type specific data or behavior.
''' </summary>
''' <seealso cref="Braretix.Network.Data.INetworkObject" />
''' <seealso cref="Braretix.Shared.Tools.ISupportsQueryPath" />
<NetworkInteroperabilitySupport(True)>
Public Class DynamicNetworkObject
    Implements INetworkObject, ISupportsQueryPath

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DynamicNetworkObject"/> class.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DynamicNetworkObject"/> class.
    ''' </summary>
    ''' <param name="owner">The owner.</param>
    Public Sub New(owner As INetworkObject)
        m_Owner = owner
    End Sub

    ''' <summary>
    ''' Gets or sets the identifier, unique within the direct owner object, of this object.
    ''' </summary>
    Public Overridable Property Name() As String Implements INetworkObject.Name
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the object that directly contains this object.
    ''' </summary>
    Public ReadOnly Property Owner As INetworkObject Implements INetworkObject.Owner
        Get
            Return m_Owner
        End Get
    End Property

    ''' <summary>
    ''' <para>Gets the absolute path to this object. The path is in the form of
    ''' <code>OuterObjectName\InnerObjectName\DesiredObjectName</code>.</para>
    ''' </summary>
    Public Overridable ReadOnly Property Path() As String Implements INetworkObject.Path
        Get
            ' A root object's path is just its name. For example, a child "B" of a root "A"
            ' gets the path "A\B".
            If Owner Is Nothing Then
                Return Me.Name
            Else
                Return String.Format("{0}\{1}", Me.Owner.Path, Me.Name)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the query path to this object.
    ''' </summary>
    ''' <value>
    ''' The path.
    ''' </value>
    Public Overridable ReadOnly Property QueryPath() As String Implements ISupportsQueryPath.QueryPath
        Get
            ' Gives an empty string when the owner has no query path. A child of such a root
            ' then starts with "/", which TrimStart removes, giving
            ' Objects:ProgrammaticName="B".
            If TypeOf Owner Is ISupportsQueryPath Then
                Return String.Format("{0}/Objects:ProgrammaticName=""{1}""", DirectCast(Owner, ISupportsQueryPath).QueryPath, Name).TrimStart("/"c)
            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Returns the first owner network object of the given type.
    ''' </summary>
    ''' <param name="type">The type of object to find.</param>
    ''' <returns>
    ''' A <see cref="INetworkObject" /> instance of the given type if found in the objet owner chain, otherwise <c>Nothing</c>.
    ''' </returns>
    Public Function GetOwnerOfType(type As Type) As INetworkObject Implements INetworkObject.GetOwnerOfType
        ' The search starts at the owner, so this object is never returned even if it matches
        ' the type.
        If Me.Owner Is Nothing Then
            Return Nothing
        ElseIf type.IsAssignableFrom(Me.Owner.GetType()) Then
            Return Me.Owner
        Else
            Return Me.Owner.GetOwnerOfType(type)
        End If
    End Function

    ''' <summary>
    ''' Return the first owner network object of the given type.
    ''' </summary>
    ''' <typeparam name="T">The type of object to find.</typeparam>
    Public Function GetOwnerOfType(Of T As INetworkObject)() As T Implements INetworkObject.GetOwnerOfType
        If Me.Owner Is Nothing Then
            Return Nothing
        ElseIf TypeOf Me.Owner Is T Then
            Return DirectCast(CObj(Me.Owner), T)
        Else
            Return Me.Owner.GetOwnerOfType(Of T)()
        End If
    End Function

    ''' <summary>
    ''' Returns the root object.
    ''' </summary>
    ''' <returns>The root object, which is not a child of any other object.</returns>
    Public Function GetRoot() As INetworkObject Implements INetworkObject.GetRoot
        If Me.Owner Is Nothing Then
            Return Me
        Else
            Return Me.Owner.GetRoot()
        End If
    End Function

    ''' <summary>
    ''' Gets the child collections added by the user.
    ''' </summary>
    Public Function GetChildLists() As IEnumerable(Of IEnumerable(Of INetworkObject)) Implements INetworkObject.GetChildLists
        Return Me.m_ChildLists
    End Function

    ''' <summary>
    ''' Adds the specified child collection of network objects.
    ''' </summary>
    ''' <param name="list">The child list.</param>
    Public Sub AddChildList(list As IList)
        Me.m_ChildLists.Add(list)
    End Sub

    ''' <summary>
    ''' Adds a new service to the object.
    ''' </summary>
    ''' <param name="service">The service.</param>
    Public Sub AddService(service As IService) Implements INetworkObject.AddService
        If service IsNot Nothing Then
            ' GetService matches any service assignable to the new service's type, so a
            ' service of the same type or a subtype is replaced. The new service goes to the
            ' end of the list.
            Dim oldService As IService = Me.GetService(service.GetType())
            If oldService IsNot Nothing Then
                Me.m_Services.Remove(oldService)
            End If
            Me.m_Services.Add(service)
        End If
    End Sub

    ''' <summary>
    ''' Gets the first service of the specified type, if present.
    ''' </summary>
    ''' <param name="serviceType">Type of the service to find.</param>
    ''' <returns>The first service which is of the given type or <c>Nothing</c> if the service is not present.</returns>
    Public Function GetService(serviceType As Type) As IService Implements INetworkObject.GetService
        ' Returns the first match in insertion order, and an assignable subtype also counts as
        ' a match.
        Return m_Services.Find(Function(service) serviceType.IsAssignableFrom(service.GetType()))
    End Function

    ''' <summary>
    ''' Gets the first service of the specified type, if present.
    ''' </summary>
    ''' <typeparam name="T">Type of the service to find.</typeparam>
    ''' <returns>The first service which is of the given type or <c>Nothing</c> if the service is not present.</returns>
    Public Function GetService(Of T As IService)() As T Implements INetworkObject.GetService
        Return CType(m_Services.Find(Function(service) GetType(T).IsAssignableFrom(service.GetType())), T)
    End Function

    ''' <summary>
    ''' Removes, if present, the first service of the specified type from this object.
    ''' </summary>
    ''' <param name="serviceType">Type of the service to remove.</param>
    ''' <returns>The removed service or <c>Nothing</c> if the service is not present.</returns>
    Public Function RemoveService(serviceType As Type) As IService Implements INetworkObject.RemoveService
        Dim result = GetService(serviceType)
        If result IsNot Nothing Then
            m_Services.Remove(result)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Removes, if present, the first service of the specified type from this object.
    ''' </summary>
    ''' <typeparam name="T">Type of the service to remove.</typeparam>
    ''' <returns>The removed service or <c>Nothing</c> if the service is not present.</returns>
    Public Function RemoveService(Of T As IService)() As T Implements INetworkObject.RemoveService
        Dim result = Me.GetService(Of T)()
        If result IsNot Nothing Then
            m_Services.Remove(result)
        End If
        Return result
    End Function

    ''' <summary>
    ''' <para>Finds the first descending network objects matching the supplied criteria.</para>
    ''' </summary>
    ''' <typeparam name="T">The type of objects to find.</typeparam>
    ''' <param name="predicate">The criteria to use when searching for objects.</param>
    ''' <returns>The first network object matching the criteria or <c>Nothing</c> if none is found.</returns>
    Public Function FindFirstObject(Of T As INetworkObject)(predicate As Predicate(Of T)) As T Implements INetworkObject.FindFirstObject
        ' A maximum of 1 stops the depth-first search at the first match.
        Return Me.FindObjects(Of T)(predicate, Nothing, 1).FirstOrDefault()
    End Function

    ''' <summary>
    ''' <para>Finds the descending network objects matching the supplied criteria.</para>
    ''' </summary>
    ''' <typeparam name="T">The type of objects to find.</typeparam>
    ''' <param name="predicate">The criteria to use when searching for objects.</param>
    ''' <param name="result">An optional list where to return the found objects.</param>
    ''' <param name="maximum">The maximum objects count to find.</param>
    ''' <returns>
    ''' The network objects matching the criteria.
    ''' </returns>
    Public Function FindObjects(Of T As INetworkObject)(predicate As Predicate(Of T), result As IList(Of T), maximum As Integer) As IEnumerable(Of T) Implements INetworkObject.FindObjects
        If result Is Nothing Then
            result = New List(Of T)
        End If

        ' Unlike GetOwnerOfType, the search includes this object itself and then goes
        ' depth-first through the child lists in the order they were added.
        If TypeOf Me Is T AndAlso predicate.Invoke(DirectCast(CObj(Me), T)) Then
            result.Add(DirectCast(CObj(Me), T))
        End If
        For Each childList As IEnumerable(Of INetworkObject) In Me.m_ChildLists
            ' The count is checked before each child. With a maximum of at least 1, the shared
            ' result list never grows past the maximum.
            If result.Count >= maximum Then
                Exit For
            End If

            For Each child As INetworkObject In childList
                If result.Count >= maximum Then
                    Exit For
                End If
                ' Children add into the same result list, so the return value of this call is
                ' not needed.
                child.FindObjects(Of T)(predicate, result, maximum)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Gets the path relatively to the supplied network object.
    ''' </summary>
    ''' <param name="relativeToObject">The reference network object.</param>
    ''' <returns>The path of this object relative to the reference object.</returns>
    Public Function GetRelativePath(relativeToObject As INetworkObject) As String Implements INetworkObject.GetRelativePath
        ' Relative to itself, the path is the object's own name, not an empty string.
        If relativeToObject Is Me Then
            Return Name
        Else
            ' Leading ".", "\" and "/" characters from the relative path are trimmed.
            Return Braretix.[Shared].Tools.FileSystem.GetRelativePath(Path, relativeToObject.Path).TrimStart(".\/".ToCharArray())
        End If
    End Function


    Private m_Name As String
    Private m_Owner As INetworkObject
    Private m_ChildLists As List(Of IEnumerable(Of INetworkObject)) = New List(Of IEnumerable(Of INetworkObject))()
    Private m_Services As List(Of IService) = New List(Of IService)()
End Class

Public Class ConnectionStateChangedEventArgs
    Inherits EventArgs

    Public Sub New(connected As Boolean, networkObject As INetworkObject)
        m_NetworkObject = networkObject
        m_Connected = connected
    End Sub

    Public Sub New(connected As Boolean, networkObject As INetworkObject, hasError As Boolean, authenticationFailed As Boolean)
        Me.New(connected, networkObject)
        m_IsOnError = hasError
        m_AuthenticationFailed = authenticationFailed
    End Sub

    Public ReadOnly Property IsOnError As Boolean
        Get
            Return m_IsOnError
        End Get
    End Property

    Public ReadOnly Property AuthenticationFailed As Boolean
        Get
            Return m_AuthenticationFailed
        End Get
    End Property


    Public ReadOnly Property Connected As Boolean
        Get
            Return m_Connected
        End Get
    End Property

    Public ReadOnly Property NetworkObject As INetworkObject
        Get
            Return m_NetworkObject
        End Get
    End Property


    Private m_Connected As Boolean
    Private m_NetworkObject As INetworkObject
    Private m_IsOnError As Boolean
    Private m_AuthenticationFailed As Boolean
End Class

''' <summary>
''' <para>Base class representing a Database file.</para>
''' </summary>
Public MustInherit Class DatabaseFile
    Inherits Entity

    ''' <summary>
    ''' <para>Initializes a new instance of the <see cref="DatabaseFile" /> class.</para>
    ''' </summary>
    ''' <param name="owner">The owner of this file.</param>
    Protected Sub New(owner As IDatabaseFileContainer)
        MyBase.New(owner)
    End Sub

    ''' <summary>
    ''' Returns the query path to this object.
    ''' </summary>
    ''' <value>
    ''' The path.
    ''' </value>
    Public Overrides ReadOnly Property QueryPath() As String
        Get
            If Me.Owner Is Nothing Then
                Return String.Empty
            Else
                Return String.Format("{0}/DatabaseFiles:ProgrammaticName=""{1}""", Me.Owner.QueryPath, Me.ProgrammaticName).TrimStart("/"c)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the content of the file.
    ''' </summary>
    ''' <value>
    ''' The content of the file.
    ''' </value>
    Public Property Data() As Byte()
        Get
            ' Content is loaded from the device on first access only. After Data is set or the
            ' file is loaded, later reads return the value held in memory.
            If Not m_DataRead Then
                LoadFile()
            End If
            Return m_Data
        End Get
        Set
            m_Data = Value
            ' Marks the content as loaded, so a later read does not replace the assigned value
            ' with the device content.
            m_DataRead = True
        End Set
    End Property

    ''' <summary>
    ''' Loads the file in memory.
    ''' </summary>
    Public Sub LoadFile()
        m_Data = InternalLoadFile()
        m_DataRead = True
    End Sub

    ''' <summary>
    ''' Saves the file to the device.
    ''' </summary>
    Public Sub SaveFile()
        ' Passes the field as it is; nothing is loaded first. Until Data has been read or set,
        ' or a load method has run, the field is Nothing.
        InternalSaveFile(m_Data)
    End Sub

    ''' <summary>
    ''' Removes this file.
    ''' </summary>
    <Obsolete("Use Delete instead")>
    Public Sub Remove()
        Me.Delete()
    End Sub

    ''' <summary>
    ''' Removes this file.
    ''' </summary>
    Public Overridable Sub Delete()
        If Me.Owner IsNot Nothing Then
            ' The constructor only accepts an IDatabaseFileContainer owner, so this cast holds
            ' for any owner set at construction.
            DirectCast(Me.Owner, IDatabaseFileContainer).DatabaseFiles.Remove(Me)
        End If
    End Sub

    ''' <summary>
    ''' Writes the content of the file with the content of the supplied file.
    ''' </summary>
    Public Sub LoadDataFromFile(fileName As String)
        m_Data = File.ReadAllBytes(fileName)
        m_DataRead = True
    End Sub

    ''' <summary>
    ''' Writes the content of the file with the content of the supplied stream. <b>No seek operation is attempted in the given stream.</b>
    ''' </summary>
    ''' <param name="stream">The stream from which to read the data to use as the content of this file.</param>
    Public Sub LoadDataFromStream(stream As Stream)
        Dim buffer(1023) As Byte
        Dim bytesRead As Integer

        Using memoryStream As New MemoryStream()
            ' Reads from the stream's current position until Read returns 0. A final
            ' zero-length Write is harmless.
            Do
                bytesRead = stream.Read(buffer, 0, buffer.Length)
                memoryStream.Write(buffer, 0, bytesRead)
            Loop While bytesRead <> 0
            m_Data = memoryStream.ToArray()
        End Using
        m_DataRead = True
    End Sub

    ''' <summary>
    ''' Saves the current content of this file to a file.
    ''' </summary>
    ''' <param name="fileName">The file in which to save the content of this file.</param>
    Public Sub SaveDataToFile(fileName As String)
        File.WriteAllBytes(fileName, Me.Data)
    End Sub

    ''' <summary>
    ''' Saves the current content of this file to a stream. <b>No seek operation is attempted on the given stream.</b>
    ''' </summary>
    ''' <param name="stream">The stream in which to save the content of this file.</param>
    Public Sub SaveDataToStream(stream As Stream)
        Dim rawData As Byte() = Me.Data
        Dim index As Integer = 0

        ' Writes in blocks of 1024 bytes. For example, 2500 bytes are written as 1024, 1024
        ' and 452. Empty content writes nothing.
        Do While index < rawData.Length
            stream.Write(rawData, index, Math.Min(1024, rawData.Length - index))

            index += 1024
        Loop
    End Sub

    ''' <summary>
    ''' Retrieves the file content from the remote device.
    ''' </summary>
    ''' <returns>Retrieved file content.</returns>
    Protected MustOverride Function InternalLoadFile() As Byte()

    ''' <summary>
    ''' Saves the file content to the remote device.
    ''' </summary>
    ''' <param name="data">The data to save.</param>
    Protected MustOverride Sub InternalSaveFile(data As Byte())


    Private m_DataRead As Boolean
    Private m_Data As Byte()
End Class

''' <summary>
''' <para>Helper class useful when implementing the <see cref="IDatabaseFileContainer" />
''' interface. </para>
''' </summary>
''' <threadsafety static="true" instance="false" />
Public NotInheritable Class DatabaseFileHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Writes the source data in one or several files obeying the file size limit.
    ''' </summary>
    ''' <param name="owner">The owner container of this file.</param>
    ''' <param name="baseName">The base name of the file.</param>
    ''' <param name="data">The data buffer to store.</param>
    Public Shared Sub WriteDatabaseFile(owner As IDatabaseFileContainer, baseName As String, data As Byte())
        ' The owner must also be a RootEntity, because the chunk size limit comes from its
        ' ObjectServer.
        Dim maxFileSize As Integer = CType(owner, RootEntity).ObjectServer.MaximumDatabaseFileSize
        ' Number of parts to write. For example, 450000 bytes with a limit of 195000 gives
        ' Ceiling(2.31) = 3 parts: baseName, baseName_01 and baseName_02. Empty data gives 0
        ' parts.
        Dim fileCount As Integer = CInt(Math.Ceiling(data.Length / maxFileSize))

        Dim file As DatabaseFile
        Dim fileName As String
        Dim indexStr As String = String.Empty, index As Integer = 0
        For fileIndex As Integer = 0 To fileCount - 1
            fileName = String.Concat(baseName, indexStr)
            ' Existing parts are reused and overwritten. A part is created only when its name
            ' is not present yet.
            If Not owner.DatabaseFiles.Contains(fileName) Then
                owner.AddDatabaseFile(fileName)
            End If
            file = owner.DatabaseFiles(fileName)
            ' Each part holds at most maxFileSize bytes. The last one holds the remainder,
            ' which is 60000 bytes in the 450000 example.
            file.Data = ArrayTools.GetRange(data, index, Math.Min(maxFileSize, data.Length - index))
            file.SaveFile()

            ' Data was just assigned, so the getter returns it without loading from the
            ' device. The offset advances by exactly the chunk length.
            index += file.Data.Length

            ' The first part has no suffix. Later parts are named "_01", "_02" and so on,
            ' which is the naming ReadDatabaseFile walks.
            indexStr = "_" & (fileIndex + 1).ToString("D2")
        Next
        ' Removes the one name that would follow the last part written, so ReadDatabaseFile
        ' stops at the new part count. With empty data this is baseName itself.
        Dim objectNameStr As String = String.Concat(baseName, indexStr)
        If owner.DatabaseFiles.Contains(objectNameStr) Then
            owner.RemoveDatabaseFile(objectNameStr)
        End If
    End Sub

    ''' <summary>
    ''' Reads the data from one or several files obeying the file size limit.
    ''' </summary>
    ''' <param name="owner">The owner container of this file.</param>
    ''' <param name="baseName">The base name of the file.</param>
    ''' <returns>Aggregated data of one or more files.</returns>
    Public Shared Function ReadDatabaseFile(owner As IDatabaseFileContainer, baseName As String) As Byte()
        ' Reads back what WriteDatabaseFile stored: the parts baseName, baseName_01,
        ' baseName_02 and so on are joined in that order. If the first part is missing, an
        ' empty array is returned, never Nothing.
        Dim loop_flag As Boolean = True
        Dim data As Byte() = New Byte(-1) {}
        Dim indexStr As String = String.Empty
        Dim index As Integer = 0
        ' Stays at Integer.MaxValue when there is no size file. Reading then goes on until a
        ' part is missing or empty.
        Dim nbrOfSubFile As Integer = Integer.MaxValue
        Dim sizeObjectName As String = baseName & "Size"

        Try
            ' An optional "<baseName>Size" file holds the total byte count of all parts as an
            ' Int32. Any failure while reading it is ignored, and the part count stays
            ' unlimited.
            Dim nbrOfSubFileData As Byte() = GetFileData(owner, sizeObjectName)
            If nbrOfSubFileData IsNot Nothing Then
                Dim sizeOfAllSubFiles As Integer = BinaryConverter.ToInt32(nbrOfSubFileData)
                ' The part count comes from the fixed WRITE_MAX_SIZE, not from the container's
                ' MaximumDatabaseFileSize. For example, a total of 400000 bytes gives
                ' Ceiling(400000 / 195000) = 3 parts.
                nbrOfSubFile = CInt(Math.Ceiling(sizeOfAllSubFiles / WRITE_MAX_SIZE))

                ' The size file is removed once it has been read, so a later read without it
                ' falls back to stopping at the first missing part.
                owner.RemoveDatabaseFile(sizeObjectName)
            End If
        Catch ex As Exception

        End Try

        Do While loop_flag
            Dim objectName As String = baseName & indexStr
            Dim subData As Byte() = Nothing

            ' A failure to read the first part is treated the same as a missing part. A
            ' failure to read a later part is passed on to the caller.
            Try
                subData = GetFileData(owner, objectName)
            Catch e As Exception
                If index > 0 Then
                    Throw
                End If
            End Try

            If subData Is Nothing Then
                loop_flag = False
            Else
                ' Grows the result by the part's length and copies the part to the tail, so
                ' parts are joined in index order.
                ReDim Preserve data(data.Length + subData.Length - 1)
                Array.Copy(subData, 0, data, data.Length - subData.Length, subData.Length)

                index += 1
                ' Builds the same suffix WriteDatabaseFile uses: "_01", "_02" and so on. The
                ' D2 format pads to at least two digits, so index 100 gives "_100".
                indexStr = "_" & index.ToString("D2")

                ' An empty part also ends the read, as does reaching the part count derived
                ' from the size file.
                If index >= nbrOfSubFile OrElse subData.Length = 0 Then
                    loop_flag = False
                End If
            End If
        Loop

        Return data
    End Function

    ''' <summary>
    ''' Returns the content of fileName, or Nothing if neither fileName nor fileName &amp; "-1"
    ''' exists. When only hyphen-numbered parts exist (name-1, name-2, ...), they are merged
    ''' into a single file under the plain name and the parts are deleted.
    ''' </summary>
    Private Shared Function GetFileData(owner As IDatabaseFileContainer, fileName As String) As Byte()
        Dim file As DatabaseFile

        If owner.DatabaseFiles.Contains(fileName) Then
            Return owner.DatabaseFiles(fileName).Data
        Else
            If owner.DatabaseFiles.Contains(fileName & "-1") Then
                Dim i As Integer = 1
                Dim isNext As Boolean = True
                Dim value As Byte() = New Byte(-1) {}
                file = owner.AddDatabaseFile(fileName)

                Dim deleteFiles As New List(Of DatabaseFile)

                ' Parts are taken from 1 upward and stop at the first gap. For example, with
                ' name-1, name-2 and name-4, only the first two are merged, and name-4 is
                ' neither merged nor deleted.
                Do While isNext
                    Dim partName As String = fileName & "-" & CStr(i)
                    If owner.DatabaseFiles.Contains(partName) Then
                        file = owner.DatabaseFiles(partName)
                        ReDim Preserve value(value.Length + file.Data.Length - 1)
                        Array.Copy(file.Data, 0, value, value.Length - file.Data.Length, file.Data.Length)
                        deleteFiles.Add(file)

                        i += 1
                    Else
                        isNext = False
                    End If
                Loop

                ' The merged file is created and saved before any part is removed. If the save
                ' throws, the original parts are still on the container.
                file = owner.AddDatabaseFile(fileName)
                file.Data = value
                file.SaveFile()
                For Each delFile As DatabaseFile In deleteFiles
                    owner.RemoveDatabaseFile(delFile)
                Next

                Return value
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Chunk size assumed by ReadDatabaseFile when it turns a total byte count from the size
    ''' file into a part count.
    ''' </summary>
    Private Const WRITE_MAX_SIZE As Integer = 195000
End Class


''' <summary>
''' <para>Base network object supporting several functionalities.</para>
''' </summary>
<NetworkInteroperabilitySupport(True)>
Partial Public MustInherit Class DataObjectServer
    Inherits RootEntity
    Implements IDisposable
    Implements IDatabaseFileContainer
    Implements IObjectServer
    Implements IEventSynchronizable
    Implements IConnectionService

    Protected Sub New()
        MyBase.New(Nothing)

        ' Registers the server as its own service, so GetService(Of IConnectionService) on
        ' this object finds it.
        AddService(Me)
    End Sub

    Public MustOverride ReadOnly Property MaximumDatabaseFileSize As Integer

    Public MustOverride ReadOnly Property Networks As GenericNetworkObjectCollection(Of Network)

    ''' <summary>
    ''' As for a device, the access key value is the server's path.
    ''' </summary>
    Private ReadOnly Property IObjectServer_AccessKeyValue As String Implements IObjectServer.AccessKeyValue
        Get
            Return Path
        End Get
    End Property

    Public Shared Function GetInvalidNameChars() As Char()
        ' A new array is returned on each call, so callers may change it without affecting
        ' others.
        Return {"'"c, Chr(34), "/"c, "\"c, ":"c, "*"c, "?"c, "<"c, ">"c, "|"c, "-"c}
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose

    End Sub

    Public Shared Property ObjectPathSeparator As String = "\"

    Public Overridable Property Synchronizer As ISynchronizeInvoke Implements IEventSynchronizable.Synchronizer

    Protected MustOverride Sub InternalOpen()
    Protected MustOverride Sub InternalClose()

    Public Sub Open()
        ' Opening an open server does nothing and raises no event.
        If IsOpen Then Return

        InternalOpen()
        ' The event is raised only after InternalOpen returns. If InternalOpen throws, no
        ' event is raised.
        OnConnectionStateChanged(New ConnectionStateChangedEventArgs(True, Me))
    End Sub

    Public Sub CloseConnection() Implements IConnectionService.CloseConnection
        If IsOpen Then
            InternalClose()
            ' Networks are reinitialized whether or not the connection was open, but the
            ' disconnected event is raised only when it was open.
            Networks.Reinitialize()
            OnConnectionStateChanged(New ConnectionStateChangedEventArgs(False, Me))
        Else
            Networks.Reinitialize()
        End If
    End Sub

    Public Sub ReOpen()
        Me.CloseConnection()
        Me.Open()
    End Sub


    Public MustOverride Function AddDatabaseFile(filename As String) As DatabaseFile Implements IDatabaseFileContainer.AddDatabaseFile
    Public MustOverride Sub RemoveDatabaseFile(filename As String) Implements IDatabaseFileContainer.RemoveDatabaseFile

    Public Sub RemoveDatabaseFile(file As DatabaseFile) Implements IDatabaseFileContainer.RemoveDatabaseFile
        RemoveDatabaseFile(file.Name)
    End Sub

    Public Sub WriteDatabaseFile(baseName As String, data As Byte()) Implements IDatabaseFileContainer.WriteDatabaseFile
        DatabaseFileHelper.WriteDatabaseFile(Me, baseName, data)
    End Sub

    Public Function ReadDatabaseFile(baseName As String) As Byte() Implements IDatabaseFileContainer.ReadDatabaseFile
        Return DatabaseFileHelper.ReadDatabaseFile(Me, baseName)
    End Function

    Protected Overridable Sub OnConnectionStateChanged(e As ConnectionStateChangedEventArgs)
        ' When a synchronizer requires it, the call is marshalled through Invoke, which blocks
        ' until done. It then re-enters this method on the synchronizer's thread to raise the
        ' event there.
        If Synchronizer IsNot Nothing AndAlso Synchronizer.InvokeRequired Then
            Synchronizer.Invoke(New Action(Of ConnectionStateChangedEventArgs)(AddressOf Me.OnConnectionStateChanged), New Object() {e})
        Else
            RaiseEvent ConnectionStateChanged(Me, e)
        End If
    End Sub

    Public Overridable Function GetInvalidFilenameChars() As Char()
        Return GetInvalidNameChars()
    End Function

    Private ReadOnly Property Service_Owner As INetworkObject Implements IService.Owner
        Get
            Return Me
        End Get
    End Property

    Private ReadOnly Property ConnectionDisplayName() As String Implements IConnectionService.ConnectionDisplayName
        Get
            Return Name
        End Get
    End Property

    Public Event ConnectionStateChanged(sender As Object, e As ConnectionStateChangedEventArgs) Implements IConnectionService.ConnectionStateChanged
End Class

''' <summary>
'''  Base class representing a device present on a network.
''' </summary>
Partial Public MustInherit Class Device
    Inherits Entity
    Implements IDevice
    Implements IDatabaseFileContainer
    Implements ISupportsMeasurementSystem
    Implements IDatabaseFileService

    Shared Sub New()
        ' Default name for the access key. It is shared by all devices and can be replaced
        ' through the property.
        AccessKeyName = "deviceAccessKey"
    End Sub

    ''' <summary>
    ''' <para>Initializes a new instance of the <see cref="Device"/> class.</para>
    ''' </summary>
    ''' <param name="owner">The owner.</param>
    Protected Sub New(owner As RootEntity)
        MyBase.New(owner)
        AddService(Me)
    End Sub

    ''' <summary>
    ''' Gets or sets the name used to identify the access key for a protected resource.
    ''' </summary>
    Public Shared Property AccessKeyName() As String

    ''' <summary>
    ''' Gets the value of the access key used to access this device.
    ''' </summary>
    Public Overridable ReadOnly Property AccessKeyValue As String Implements IDevice.AccessKeyValue
        Get
            ' By default, the access key value is the device's absolute path.
            Return Path
        End Get
    End Property

    Private ReadOnly Property Service_Owner As INetworkObject Implements IService.Owner
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Indicates if the specified device is compatible with this one.
    ''' </summary>
    ''' <param name="device">The device to compare.</param>
    ''' <returns><c>True</c> if the device is compatible, <c>False</c> if not.</returns>
    Public Overridable Function IsCompatibleWith(device As IDevice) As Boolean Implements IDevice.IsCompatibleWith
        ' By default, every device is reported as compatible.
        Return True
    End Function

    ''' <summary>
    ''' Changes the measurement system used by the device.
    ''' </summary>
    ''' <param name="newSystem">The new measurement system</param>
    ''' <exceptions cref="ArgumentException">The specified measurement is not supported.</exceptions>
    Public Overridable Sub ChangeMeasurementSystem(newSystem As MeasurementSystem) Implements ISupportsMeasurementSystem.ChangeMeasurementSystem

    End Sub

    ''' <summary>
    ''' Adds the specified file to this device.
    ''' </summary>
    ''' <param name="filename">The file name.</param>
    ''' <remarks>It does not support engine file creation at root.</remarks>
    Public MustOverride Function AddDatabaseFile(filename As String) As DatabaseFile Implements IDatabaseFileContainer.AddDatabaseFile

    ''' <summary>
    ''' Removes, if it is present, a file with the specified filename from this device.
    ''' </summary>
    ''' <param name="filename">The file name.</param>
    Public MustOverride Sub RemoveDatabaseFile(filename As String) Implements IDatabaseFileContainer.RemoveDatabaseFile


    Public Sub RemoveDatabaseFile(file As DatabaseFile) Implements IDatabaseFileContainer.RemoveDatabaseFile
        RemoveDatabaseFile(file.Name)
    End Sub

    ''' <summary>
    ''' Writes the source data in one or several files obeying the file size limit.
    ''' </summary>
    ''' <param name="baseName">The base name of the file.</param>
    ''' <param name="data">The data buffer to store.</param>
    ''' <remarks>It does not support engine file creation at root.</remarks>
    Public Sub WriteDatabaseFile(baseName As String, data As Byte()) Implements IDatabaseFileContainer.WriteDatabaseFile
        DatabaseFileHelper.WriteDatabaseFile(Me, baseName, data)
    End Sub

    ''' <summary>
    ''' Reads the data from one or several files obeying the file size limit.
    ''' </summary>
    ''' <param name="baseName">The base name of the file.</param>
    ''' <returns>Aggregated data of one or more files.</returns>
    Public Function ReadDatabaseFile(baseName As String) As Byte() Implements IDatabaseFileContainer.ReadDatabaseFile
        Return DatabaseFileHelper.ReadDatabaseFile(Me, baseName)
    End Function

    ''' <summary>
    ''' The obj argument is not used: writing and reading through the service always target this
    ''' device.
    ''' </summary>
    Private Sub Service_WriteFile(obj As INetworkObject, baseName As String, data As Byte()) Implements IDatabaseFileService.WriteFile
        DatabaseFileHelper.WriteDatabaseFile(Me, baseName, data)
    End Sub

    Private Function Service_ReadFile(obj As INetworkObject, baseName As String) As Byte() Implements IDatabaseFileService.ReadFile
        Return DatabaseFileHelper.ReadDatabaseFile(Me, baseName)
    End Function

    ''' <summary>
    ''' Checks only the exact name; split parts such as name_01 or name-1 are not considered.
    ''' </summary>
    Private Function Service_FileExists(obj As INetworkObject, filename As String) As Boolean Implements IDatabaseFileService.FileExists
        Return DatabaseFiles.Contains(filename)
    End Function

    Private Sub Service_DeleteFile(obj As INetworkObject, filename As String) Implements IDatabaseFileService.DeleteFile
        Dim file As DatabaseFile = DatabaseFiles.FirstOrDefault(Function(item) item.ProgrammaticName = filename)
        If file IsNot Nothing Then file.Delete()
    End Sub

    Private Function Service_ListFiles(obj As INetworkObject) As IEnumerable(Of String) Implements IDatabaseFileService.ListFiles
        Return DatabaseFiles.Select(Function(item) item.ProgrammaticName).ToList()
    End Function

    Private Function Service_GetInvalidFilenameChars() As Char() Implements IDatabaseFileService.GetInvalidFilenameChars
        Return DataObjectServer.GetInvalidNameChars()
    End Function

    Public Overridable Function GetDateTime() As DateTime
        ' DateTime.MinValue is the default result when a device does not override this.
        Return DateTime.MinValue
    End Function

End Class

''' <summary>
'''  Base class representing a folder containing one or more devices.
''' </summary>
Partial Public MustInherit Class DeviceFolder
    Inherits Entity
    Implements IDeviceFolderContainer
    Implements IDeviceContainer
    Implements IDeviceFolder

    ''' <summary>
    '''  Initializes a new instance of the <see cref="DeviceFolder"/> class.
    ''' </summary>
    ''' <param name="owner">The owner of this folder.</param>
    Protected Sub New(owner As RootEntity)
        MyBase.New(owner)
    End Sub

    ''' <summary>
    ''' Gets a collection of folders direct children of this folder.
    ''' </summary>
    Private ReadOnly Property DeviceFolders_list() As List(Of IDeviceFolder) Implements IDeviceFolder.DeviceFolders
        Get
            ' A new list is built on every call, and items that do not implement IDeviceFolder
            ' are left out.
            Return DeviceFolders.OfType(Of IDeviceFolder)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' Gets a collection of devices direct children of this folder.
    ''' </summary>
    Private ReadOnly Property Devices_list() As List(Of IDevice) Implements IDeviceFolder.Devices
        Get
            ' A new list is built on every call, and items that do not implement IDevice are
            ' left out.
            Return Devices.OfType(Of IDevice)().ToList()
        End Get
    End Property
End Class

''' <summary>
'''  Base class representing a network enabled entity.
''' </summary>
Public MustInherit Class Entity
    Inherits RootEntity

    ''' <summary>
    '''  Initializes a new instance of the <see cref="Entity"/> class.
    ''' </summary>
    ''' <param name="owner">The owner of this entity.</param>
    Protected Sub New(owner As RootEntity)
        MyBase.New(owner)
    End Sub

    ''' <summary>
    ''' Gets a reference to the <b>Network</b> parent of this network object.
    ''' </summary>
    Public ReadOnly Property Network As Network
        Get
            ' Checks this object first, then its owner, then walks up through Entity owners.
            ' It returns Nothing at the first owner that is neither a Network nor an Entity.
            If TypeOf Me Is Network Then
                Return DirectCast(Me, Network)
            ElseIf TypeOf Me.Owner Is Network Then
                Return DirectCast(Me.Owner, Network)
            ElseIf Me.Owner Is Nothing Then
                Return Nothing
            ElseIf TypeOf Me.Owner Is Entity Then
                Return DirectCast(Me.Owner, Entity).Network
            Else
                Return Nothing
            End If
        End Get
    End Property
End Class

''' <summary>
''' <para>Base class representing a network containing one or more devices or device folders.</para>
''' </summary>
Partial Public MustInherit Class Network
    Inherits Entity
    Implements IDeviceFolderContainer
    Implements IDeviceContainer
    Implements IDatabaseFileContainer
    Implements INetwork

    ''' <summary>
    ''' <para>Initializes a new instance of the <see cref="Network"/> class.</para>
    ''' </summary>
    ''' <param name="owner">The owner of this network.</param>
    Protected Sub New(owner As RootEntity)
        MyBase.New(owner)
    End Sub

    ''' <summary>
    ''' Returns a collection of folders within this network.
    ''' </summary>
    Private ReadOnly Property DeviceFolders_INetwork() As List(Of IDeviceFolder) Implements INetwork.DeviceFolders
        Get
            ' A new list is built on every call, so changing it does not change the network's
            ' folders.
            Return DeviceFolders.OfType(Of IDeviceFolder)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' Returns a collection of devices direct children of this network.
    ''' </summary>
    Private ReadOnly Property Devices_INetwork() As List(Of IDevice) Implements INetwork.Devices
        Get
            ' A new list is built on every call, so changing it does not change the network's
            ' devices.
            Return Devices.OfType(Of IDevice)().ToList()
        End Get
    End Property

    Public MustOverride Function AddDatabaseFile(filename As String) As DatabaseFile Implements IDatabaseFileContainer.AddDatabaseFile
    Public MustOverride Sub RemoveDatabaseFile(filename As String) Implements IDatabaseFileContainer.RemoveDatabaseFile

    Public Sub RemoveDatabaseFile(file As DatabaseFile) Implements IDatabaseFileContainer.RemoveDatabaseFile
        RemoveDatabaseFile(file.Name)
    End Sub

    ''' <summary>
    ''' Writes the source data in one or several files obeying the file size limit.
    ''' </summary>
    ''' <param name="baseName">The base name of the file.</param>
    ''' <param name="data">The data buffer to store.</param>
    ''' <remarks>It does not support engine file creation at root.</remarks>
    Public Sub WriteDatabaseFile(baseName As String, data As Byte()) Implements IDatabaseFileContainer.WriteDatabaseFile
        DatabaseFileHelper.WriteDatabaseFile(Me, baseName, data)
    End Sub

    ''' <summary>
    ''' Reads the data from one or several files obeying the file size limit.
    ''' </summary>
    ''' <param name="baseName">The base name of the file.</param>
    ''' <returns>Aggregated data of one or more files.</returns>
    Public Function ReadDatabaseFile(baseName As String) As Byte() Implements IDatabaseFileContainer.ReadDatabaseFile
        Return DatabaseFileHelper.ReadDatabaseFile(Me, baseName)
    End Function
End Class

Public Class NetworkObjectEventArgs
    Inherits EventArgs

    Public ReadOnly Property NetworkObject As INetworkObject
        Get
            Return m_NetworkObject
        End Get
    End Property

    Public Sub New(networkObject As INetworkObject)
        Me.m_NetworkObject = networkObject
    End Sub


    Private m_NetworkObject As INetworkObject
End Class

#End Region

#End Region
