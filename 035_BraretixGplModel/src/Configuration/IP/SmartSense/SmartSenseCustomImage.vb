' Holds one custom image as a Bitmap in the Data property, alongside a CRC32 of its PNG encoding
' in DataCrc. The CRC is recomputed when Data changes through a handled property change, when
' UpdateDataCrc is called, and again once deserialization completes. Binary serialization stores
' the bitmap as PNG bytes paired with a project-relative filename, and loading decodes those bytes
' back into an image. The owning SmartSenseCustomImageManager is assigned through
' SetCustomImageManager. It supplies the common resource, unique default names and project change
' notification, and it is told when users join or leave. One-time setup (taking ownership) runs
' only once a manager with a device platform is present. A ManualChange flag stops changes made
' inside the property change handler from being handled again.
Imports System.Text
Imports System.Drawing
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime

Namespace Configuration.IP.SmartSense
'* ======================================================================= *'
'* ======================================================================= *'
<Serializable()> <XmlElementName("CustomImage")> <DisplayName("Custom Image")> <ObjectWrite.Xml.ObjectXmlWriter(GetType(SmartSenseCustomImageXmlWriter))>
Public Class SmartSenseCustomImage
    Inherits SmartSenseComponentEntity
    Implements ISmartSenseConfigurationCrcDataProvider
    '* ====================================================================== *'

    Public Const DefaultCustomImageName As String = "Custom Image"

    ''' <summary>
    ''' Uses index -1, the unassigned value described at the Index field, so the image starts with
    ''' no file index.
    ''' </summary>
    Public Sub New(ByVal name As String)
    '------------------------------------------------------------------------ *'
        Me.New(name, -1)
    End Sub 'New

    ''' <summary>
    ''' Passes String.Empty as the name straight to the base. OnNameChanged replaces an empty name
    ''' only when a later property change is handled.
    ''' </summary>
    Public Sub New(ByVal index As Int32)
    '------------------------------------------------------------------------ *'
        Me.New(String.Empty, index)
    End Sub 'New

    Public Sub New(ByVal name As String, ByVal index As Int32)
    '------------------------------------------------------------------------ *'
        MyBase.New(name)

        ' The index fixes both file names built by FormatProjectSerializationFilename and
        ' FormatDeviceFilename. For example, index 3 gives Image3.png in the project and
        ' resources/image3.png on the device.
        m_Index = index
        ' The collection is owned by this image. Through WithEvents, its Inserted and Removed
        ' events reach m_Users_OnInserted and m_Users_OnRemoved.
        m_Users = New SmartSenseCustomImageUserCollection(Me)

        ' Each instance gets its own monitor. IsComputingConfigurationCrcData and
        ' GetConfigurationCrcData both read it, so it must exist before either is used.
        m_ConfigurationDataXmlWrittingMonitor = New Braretix.Shared.Runtime.ConcurrentExecutionScopeMonitor()
    End Sub 'New

#Region " [ Serialization ] "

    ''' <summary>
    ''' Deserialization constructor. m_Users and the monitor are NonSerialized, so they are rebuilt
    ''' here as in the main constructor. Without this they would be Nothing after loading.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    '------------------------------------------------------------------------ *'
        MyBase.New(info, context)

        ' The new collection starts empty: users are not restored from the serialized data.
        m_Users = New SmartSenseCustomImageUserCollection(Me)

        m_ConfigurationDataXmlWrittingMonitor = New Braretix.Shared.Runtime.ConcurrentExecutionScopeMonitor()
    End Sub 'New

    ''' <summary>
    ''' Only a Data property that holds a bitmap takes the PNG path. A Nothing Data, and every other
    ''' property, goes to the base serializer.
    ''' </summary>
    Protected Overrides Sub SerializeProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
    '------------------------------------------------------------------------*'
        If prop Is Data AndAlso prop.Value IsNot Nothing Then
            SerializeDataProperty(prop, info)
            Exit Sub
        End If

        MyBase.SerializeProperty(prop, info)
    End Sub 'SerializeProperty

    ''' <summary>
    ''' Saves a clone of the bitmap as PNG into memory and stores the bytes under "Data". They are
    ''' wrapped in an OuterableObject with the project filename. For index 2 that filename is
    ''' Config\IP\SmartSense\Images\Custom\Image2.png.
    ''' </summary>
    Private Sub SerializeDataProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
    '------------------------------------------------------------------------*'
        Using s As System.IO.MemoryStream = New System.IO.MemoryStream()
            ' The clone is disposed at the end of the Using block. The bitmap held in Data is only
            ' read and stays in place.
            Using bmp As Bitmap = DirectCast(prop.Value, Bitmap).Clone()
                bmp.Save(s, System.Drawing.Imaging.ImageFormat.Png)
                info.AddValue("Data", New Global.Braretix.Shared.Serialization.Xml.OuterableObject(FormatProjectSerializationFilename(), s.ToArray()))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Data and DataCrc each need a custom reader because of how they are stored. Every other
    ''' property is read by the base.
    ''' </summary>
    Protected Overrides Sub DeserializeProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
    '------------------------------------------------------------------------ *'
        Select Case True
            Case prop Is Data : DeserializeDataProperty(prop, info)
            Case prop Is DataCrc : DeserializeDataCrcProperty(prop, info)
            Case Else : MyBase.DeserializeProperty(prop, info)
        End Select
    End Sub 'DeserializeProperty

    ''' <summary>
    ''' Reads "Data" and accepts it only as a non-empty byte array. If the entry is missing, is
    ''' another type, or is empty, the property keeps its current value.
    ''' </summary>
    Private Sub DeserializeDataProperty(ByVal prop As ObjectProperty, ByVal info As SerializationInfo)
    '------------------------------------------------------------------------ *'
        Dim value As Object = Nothing
        ' The returned success flag is ignored. A missing entry leaves value as Nothing, which the
        ' TryCast below turns into no byte array.
        Global.Braretix.Shared.Serialization.SerializationTools.TryGetElementInSerializationInfo(info, "Data", value)

        Dim byteArray As Byte() = TryCast(value, Byte())

        If (byteArray IsNot Nothing AndAlso byteArray.Length > 0) Then
            Using stream As New IO.MemoryStream()
                stream.Write(byteArray, 0, byteArray.Length)
                ' Rewinds to the start after writing so Image.FromStream reads the PNG from its
                ' first byte.
                stream.Position = 0

                Try
                    prop.FastSetValue(Image.FromStream(stream))
                    prop.Save()
                Catch ex As Exception
                    ' A decoding failure is logged with the project filename instead of being
                    ' rethrown. Loading then carries on with Data left unchanged.
                    ErrorManager.LogMessage(String.Format("Unable to load '{0}' from the project.", FormatProjectSerializationFilename()), "BLE Room Device Image File Loading Error", MessageSeverity.Error)
                End Try
            End Using
        End If
    End Sub 'DeserializeDataProperty

    ''' <summary>
    ''' Takes the stored "DataCrc" when present. Otherwise it computes the CRC from whatever Data
    ''' holds at that moment; if Data has not been read yet, that is the CRC of an empty byte array.
    ''' </summary>
    Private Sub DeserializeDataCrcProperty(ByVal prop As ObjectProperty, info As SerializationInfo)
    '------------------------------------------------------------------------ *'
        Dim targetCrc As UInt32
        Dim serializedCrcFound As Boolean = Global.Braretix.Shared.Serialization.SerializationTools.TryGetElementInSerializationInfo(info, "DataCrc", targetCrc)

        If (serializedCrcFound = False) Then
            targetCrc = ComputeImageCrc(Data.Value)
        End If

        prop.FastSetValue(targetCrc)
        prop.Save()
    End Sub 'DeserializeDataCrcProperty

    ''' <summary>
    ''' Runs after the whole object graph is loaded. UpdateDataCrc then recomputes the CRC from the
    ''' loaded image, so a stored CRC that no longer matches the image is replaced.
    ''' </summary>
    Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As Global.Braretix.Shared.Serialization.DeserializationStreamingContext)
    '------------------------------------------------------------------------ *'
        MyBase.OnDeserializationProcessCompleted(context)

        Me.UpdateDataCrc()
    End Sub 'OnDeserializationProcessCompleted

#End Region '[ Serialization ]

    ''' <summary>
    ''' Registers the Data and DataCrc properties that the Data and DataCrc accessors look up by
    ''' name. The lookup strings must match the names used here.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
    '------------------------------------------------------------------------ *'
        MyBase.InitializeProperties()

        Me.AddProperty(New GenericProperty(Of Bitmap)(Me, "Data"))
        Me.AddProperty(New GenericProperty(Of UInteger)(Me, "DataCrc"))

        ' When the object is cloned, Name keeps its default value.
        Name.KeepDefaultOnClone = True
        Save()
    End Sub 'InitializeProperties

    ''' <summary>
    ''' Before base validation, compiles the configuration if needed. This happens only when a
    ''' compilation manager is reachable through the manager and its common resource, and no
    ''' compilation scope is already active, which keeps compilation from starting again from inside
    ''' one.
    ''' </summary>
    Public Overrides Sub ValidateProperties()
    '------------------------------------------------------------------------ *'
        Dim commonResource As SmartSenseCommonResource = Me.CustomImageManager?.CommonResource
        Dim compilationManager As Compilation.SmartSenseConfigurationCompilationManager = commonResource?.ConfigurationCompilationManager

        If (compilationManager IsNot Nothing AndAlso Compilation.SmartSenseConfigurationCompiler.CurrentlyWithinCompilationScope = False) Then
            compilationManager.CompileConfigurationIfNeeded()
        End If

        MyBase.ValidateProperties()
    End Sub 'ValidateProperties

    '* ===[ FormatProjectSerializationFilename ]=========================================== *'
    ''' <summary>
    ''' The filename to use when serializing this object into the project file
    ''' </summary>
    ''' <returns>The complete filename with its extension</returns>
    Public Function FormatProjectSerializationFilename() As String
        ' Example: Index 5 gives Config\IP\SmartSense\Images\Custom\Image5.png, and an unassigned
        ' index -1 gives Image-1.png. SerializeDataProperty and the deserialization error message
        ' both use this name.
        Return String.Format("Config\IP\SmartSense\Images\Custom\Image{0}.png", Me.Index)
    End Function 'FormatProjectSerializationFilename

    '* ===[ FormatDeviceFilename ]======================================================== *'
    ''' <summary>
    ''' The filename to use when saving the configuration into the device
    ''' </summary>
    ''' <returns>The complete filename with its extension</returns>
    Public Function FormatDeviceFilename() As String
        'Filepath to the file on the device.
        Return String.Format("resources/image{0}.png", Me.Index)
    End Function 'FormatDeviceFilename

#Region " [ Change device platform handling ] "

    ''' <summary>
    ''' Delegates to SetupCustomImage. Because of its m_Initialized guard, a platform change after
    ''' the first successful setup does nothing further.
    ''' </summary>
    Public Overridable Sub ChangeDevicePlatform(ByVal newPlatform As Platforms.Platform)
    '------------------------------------------------------------------------ *'
        SetupCustomImage()
    End Sub 'ChangeDevicePlatform

#End Region '[ Change device platform handling]
    ''' <summary>
    ''' Runs setup at most once per instance. It returns early when setup has already run, when
    ''' there is no manager, or when the manager has no device platform. In those early-return cases
    ''' m_Initialized stays False, so a later call can try again.
    ''' </summary>
    Public Sub SetupCustomImage()
    '------------------------------------------------------------------------ *'
        If (m_Initialized) Then
            Exit Sub
        End If

        If (CustomImageManager?.DevicePlatform Is Nothing) Then
            Exit Sub
        End If

        ' The flag is set before InternalSetupCustomImage runs. A call that re-enters during
        ' setup, or follows a failure inside it, therefore does not repeat setup.
        m_Initialized = True
        InternalSetupCustomImage()
    End Sub 'SetupCustomImage

    ''' <summary>
    ''' Override point for subclasses. By default it only takes ownership through the base class.
    ''' </summary>
    Protected Overridable Sub InternalSetupCustomImage()
    '------------------------------------------------------------------------ *'
        TakeOwnership()
    End Sub 'InternalSetupCustomImage

#Region " [ CustomImageManager ] "
    'NonSerialized because managed in a different way to ensure it's not serialized by surrounding PowerList.
    <NonSerialized()> _
    Private m_CustomImageManager As SmartSenseCustomImageManager

    ''' <summary>
    ''' May be Nothing until SetCustomImageManager is called. GetCommonResource, naming and user
    ''' notification all check for that.
    ''' </summary>
    Public ReadOnly Property CustomImageManager() As SmartSenseCustomImageManager
        '------------------------------------------------------------------------ *'
        Get
            Return m_CustomImageManager
        End Get
    End Property 'CustomImageManager

    ''' <summary>
    ''' Replaces the manager. Ownership is released first, but only when there was a previous
    ''' manager and ownership management is enabled. OnCustomImageManagerChanged fires only when the
    ''' new manager is a different object. setupCustomImage is honoured even when the manager is
    ''' unchanged. For example, passing Nothing clears the manager, and the later SetupCustomImage
    ''' call then exits because there is no platform.
    ''' </summary>
    Public Sub SetCustomImageManager(ByVal manager As SmartSenseCustomImageManager, ByVal setupCustomImage As Boolean)
        '------------------------------------------------------------------------ *'
        Dim oldManager As SmartSenseCustomImageManager = m_CustomImageManager

        If oldManager IsNot manager Then
            If (oldManager IsNot Nothing AndAlso OwnershipManagementEnabled) Then
                ReleaseOwnership()
            End If
            m_CustomImageManager = manager
            OnCustomImageManagerChanged(oldManager, manager)
        End If

        If (setupCustomImage) Then
            Me.SetupCustomImage()
        End If
    End Sub 'SetCustomImageManager

    ''' <summary>
    ''' Override point called after the field holds the new manager. Its default body is empty.
    ''' </summary>
    Protected Overridable Sub OnCustomImageManagerChanged(ByVal oldManager As SmartSenseCustomImageManager, ByVal newManager As SmartSenseCustomImageManager)
        '------------------------------------------------------------------------ *'
    End Sub 'OnCustomImageManagerChanged

#End Region '[ CustomImageManager ]

#Region " [ Index ] "
    '* ================================================================== *'
    '* THIS IS REQUIRED FOR CONFIGURATION GENERATING AND DEVICE IMPORTATION
    '* WHEN SET TO -1 PROPERTY IS NOT WRITTEN IN CONFIG.XML
    <Global.Braretix.Shared.Serialization.XmlElementName("IDX")> _
    Private m_Index As Int32
    '* ================================================================== *'

    Public ReadOnly Property Index() As Int32
    '----------------------------------------------------------------------- *'
        Get
            ' Returns -1 until an index has been assigned.
            Return m_Index
        End Get
    End Property 'Index

    ''' <summary>
    ''' Assigning the same value does nothing. Otherwise the field is updated before OnIndexChanged
    ''' receives both the old and new values, so the file name methods already use the new index
    ''' inside the hook.
    ''' </summary>
    Public Sub ChangeIndex(ByVal newIndex As Int32)
    '----------------------------------------------------------------------- *'
        If (m_Index <> newIndex) Then
            Dim oldIndex As Int32 = m_Index
            m_Index = newIndex
            OnIndexChanged(oldIndex, newIndex)
        End If
    End Sub 'ChangeIndex

    ''' <summary>
    ''' Override point. Its default body is empty.
    ''' </summary>
    Protected Overridable Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
    '----------------------------------------------------------------------- *'
    End Sub 'OnIndexChanged

#End Region '[ Index ]

#Region " [ SmartSenseCommonResource ] "

    ''' <summary>
    ''' Returns Nothing while no manager is assigned.
    ''' </summary>
    Public Overrides Function GetCommonResource() As SmartSenseCommonResource
        '------------------------------------------------------------------------ *'
        Return Me.CustomImageManager?.CommonResource

    End Function 'GetCommonResource

#End Region '[ SmartSenseCommonResource ]

#Region " [ Properties ] "

    ''' <summary>
    ''' Overridden only to attach metadata. Cancellable(False) matters: OnPropertyChanged notifies
    ''' the project of a change only for non-cancellable properties.
    ''' </summary>
    <System.ComponentModel.Category("General")> <DefaultValue("Custom Image")> <Cancellable(False)> <XmlRepresentation(XmlRepresentation.Attribute)>
    Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
        '------------------------------------------------------------------------ *'
        Get
            Return MyBase.Name
        End Get
    End Property 'Name

    ''' <summary>
    ''' XmlVisible(False) keeps the bitmap out of the XML. Its content is represented there by
    ''' DataCrc, and in binary serialization by the PNG bytes from SerializeDataProperty.
    ''' </summary>
    <System.ComponentModel.Category("Preview")> <XmlVisible(False)>
    Public ReadOnly Property Data() As GenericProperty(Of Bitmap)
    '----------------------------------------------------------------------- *'
        Get
            Return Me.Properties("Data")
        End Get
    End Property 'Data

    ''' <summary>
    ''' Hidden from browsing and read-only. Its value is kept by UpdateDataCrc and
    ''' DeserializeDataCrcProperty rather than set by users.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.Attribute), XmlElementName("crc"), Browsable(False), ReadOnlyProperty(True)>
    Public ReadOnly Property DataCrc() As GenericProperty(Of UInteger)
        '------------------------------------------------------------------------ *'
        Get
            Return Me.Properties("DataCrc")
        End Get
    End Property 'DataCrc

    ''' <summary>
    ''' True only while OnPropertyChanged is handling a change. ShouldHandleChange then skips nested
    ''' changes, such as the default name being set.
    ''' </summary>
    <NonSerialized()> _
    Private m_ManualChange As Boolean

    Private Property ManualChange() As Boolean
    '----------------------------------------------------------------------- *'
        Get
            Return m_ManualChange
        End Get
        Set
            m_ManualChange = Value
        End Set
    End Property 'ManualChange

    ''' <summary>
    ''' Set when SetupCustomImage runs setup. It is not serialized, so a deserialized image goes
    ''' through setup again.
    ''' </summary>
    <NonSerialized()> _
    Private m_Initialized As Boolean

#Region " [ ComputeConfigurationCrc() ] "

    ''' <summary>
    ''' Marks when GetConfigurationCrcData is running. It is recreated in both constructors because
    ''' it is not serialized.
    ''' </summary>
    <NonSerialized()> _
    Private m_ConfigurationDataXmlWrittingMonitor As Braretix.Shared.Runtime.ConcurrentExecutionScopeMonitor

    Private ReadOnly Property ConfigurationDataXmlWrittingMonitor() As Braretix.Shared.Runtime.ConcurrentExecutionScopeMonitor
        '------------------------------------------------------------------------ *'
        Get
            Return m_ConfigurationDataXmlWrittingMonitor
        End Get
    End Property 'ConfigurationDataXmlWrittingMonitor

    ''' <summary>
    ''' True only while GetConfigurationCrcData is writing this object to XML. Other code can use it
    ''' to tell that the XML is being produced for a CRC.
    ''' </summary>
    Public ReadOnly Property IsComputingConfigurationCrcData() As Boolean Implements ISmartSenseConfigurationCrcDataProvider.IsComputingConfigurationCrcData
        '------------------------------------------------------------------------ *'
        Get
            Return Me.ConfigurationDataXmlWrittingMonitor.CurrentlyWithinScope
        End Get
    End Property 'IsComputingConfigurationCrcData

#End Region '[ ComputeConfigurationCrc() ]

#End Region '[ Properties ]

#Region " [ Users ] "

    Public ReadOnly Property Users() As SmartSenseCustomImageUserCollection
    '----------------------------------------------------------------------- *'
        Get
            Return m_Users
        End Get
    End Property 'Users

    <NonSerialized()> _
    Private WithEvents m_Users As SmartSenseCustomImageUserCollection

    ''' <summary>
    ''' Count is read after insertion, so IsFirstUser is True exactly when the collection went from
    ''' empty to one user.
    ''' </summary>
    Private Sub m_Users_OnInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ISmartSenseCustomImageUser)) Handles m_Users.Inserted
    '------------------------------------------------------------------------ *'
        OnUserAdded(New SmartSenseCustomImageUserAddedEventArgs(Me, e.Element, m_Users.Count = 1))
    End Sub 'm_Users_OnInserted

    ''' <summary>
    ''' Count is read after removal, so IsLastUser is True exactly when the last user has left.
    ''' </summary>
    Private Sub m_Users_OnRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ISmartSenseCustomImageUser)) Handles m_Users.Removed
    '------------------------------------------------------------------------ *'
        OnUserRemoved(New SmartSenseCustomImageUserRemovedEventArgs(Me, e.Element, m_Users.Count = 0))
    End Sub 'm_Users_OnRemoved

    Public Event UserAdded(ByVal sender As Object, ByVal e As SmartSenseCustomImageUserAddedEventArgs)

    ''' <summary>
    ''' Raises the instance event first, then forwards the same arguments to the manager if one is
    ''' assigned.
    ''' </summary>
    Protected Overridable Sub OnUserAdded(ByVal e As SmartSenseCustomImageUserAddedEventArgs)
    '----------------------------------------------------------------------- *'
        RaiseEvent UserAdded(Me, e)
        If (CustomImageManager IsNot Nothing) Then
            CustomImageManager.NotifyCustomImageUserAdded(e)
        End If
    End Sub 'OnUserAdded

    Public Event UserRemoved(ByVal sender As Object, ByVal e As SmartSenseCustomImageUserRemovedEventArgs)

    ''' <summary>
    ''' Same order as OnUserAdded: the local event fires first, then the manager is notified if
    ''' present.
    ''' </summary>
    Protected Overridable Sub OnUserRemoved(ByVal e As SmartSenseCustomImageUserRemovedEventArgs)
        '----------------------------------------------------------------------- *'
        RaiseEvent UserRemoved(Me, e)

        If (CustomImageManager IsNot Nothing) Then
            CustomImageManager.NotifyCustomImageUserRemoved(e)
        End If
    End Sub 'OnUserRemoved

#End Region '[ Users ]

#Region " [ Property change handling ] "
    ''' <summary>
    ''' Decides whether OnPropertyChanged does its own handling. A change is skipped when it comes
    ''' from inside that handling, when the value is unchanged, or when the object is still being
    ''' deserialized.
    ''' </summary>
    Private Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
    '----------------------------------------------------------------------- *'
        'The change may come from within the class - Skipping
        If (ManualChange) Then
            Return False
        End If

        ' Object.Equals treats two Nothing values as equal, so setting Nothing over Nothing is
        ' also skipped.
        If (Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue)) Then
            'Standard property setting with set to the same value - Skipping
            Return False
        End If

        If (Me.InDeserializationProcess) Then
            'Manual change during object loading - Skipping
            Return False
        End If

        Return True
    End Function 'ShouldHandleChange

    '* ===[ OnPropertyChanged ]=========================================================== *'
    ''' <summary>
    ''' Handle property change operation that occured on a property
    ''' </summary>
    ''' <param name="e">Property changed event arguments</param>
    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
        ' ManualChange stays True for the whole handling and is cleared in Finally even on an
        ' exception. A nested change raised inside, such as OnNameChanged assigning Name, is then
        ' passed only to the base.
        If (ShouldHandleChange(e)) Then
            ManualChange = True
            Try
                'Synchronize the child object
                Select Case True
                    Case e.RootEvent.Property Is Name : OnNameChanged()
                    Case e.RootEvent.Property Is Data : OnDataChanged()
                End Select

                ' The project is told about the change only for non-cancellable properties, and
                ' only when a manager and its project exist. Name is one such property, since it
                ' carries Cancellable(False).
                If (e.Property IsNot Nothing AndAlso e.Property.IsCancellable = False AndAlso Me.CustomImageManager IsNot Nothing AndAlso Me.CustomImageManager.Project IsNot Nothing) Then
                    Me.CustomImageManager.Project.NotifyProjectChanged()
                End If
            Finally
                ManualChange = False
            End Try
        End If

        ' Always runs, whether or not the change was handled here.
        MyBase.OnPropertyChanged(e)
    End Sub 'OnPropertyChanged

    ''' <summary>
    ''' Only an empty or Nothing name is replaced. With a manager, the replacement comes from
    ''' GetUniqueCustomImageName seeded with "Custom Image".
    ''' </summary>
    Private Sub OnNameChanged()
        '------------------------------------------------------------------------ *'
        If String.IsNullOrEmpty(Name.Value) Then
            Name.Value = GetDefaultNameToDisplay()
        End If
    End Sub 'OnNameChanged

    ''' <summary>
    ''' Keeps DataCrc in step whenever a handled change replaces the bitmap.
    ''' </summary>
    Private Sub OnDataChanged()
        '------------------------------------------------------------------------ *'
        UpdateDataCrc()
    End Sub 'OnDataChanged

    Protected Overridable Sub UpdateConfigurationAttributes()
    End Sub 'UpdateConfigurationAttributes

    ''' <summary>
    ''' Computes the CRC32 of the PNG encoding of Data, or of an empty byte array when Data is
    ''' Nothing. The result is written with FastSetValue.
    ''' </summary>
    Public Sub UpdateDataCrc()
        '------------------------------------------------------------------------ *'
        Dim targetCrc As UInt32 = ComputeImageCrc(Data.Value)
        Me.DataCrc.FastSetValue(targetCrc)
    End Sub 'UpdateDataCrc

#End Region '[ Property change handling ]

#Region " [ UpdateImageData() ] "

    ''' <summary>
    ''' With no encoder, the bitmap is stored exactly as given.
    ''' </summary>
    Public Sub UpdateData(ByVal image As Bitmap)
        Me.UpdateData(image, Nothing)
    End Sub

    ''' <summary>
    ''' With an encoder, the image is first reshaped by GetEncodedImage using the encoder's size,
    ''' padding and growth settings. It is then round-tripped through PNG. The previous bitmap is
    ''' disposed before the new one is assigned, so callers must not keep using the old Data value.
    ''' Assigning Data.Value goes through OnPropertyChanged, which updates the CRC.
    ''' </summary>
    Public Sub UpdateData(ByVal image As Bitmap, ByVal encoder As SmartSenseImageEncoder)
        Dim imageToUse As Bitmap = image

        If encoder IsNot Nothing Then
            Using processedImage As Bitmap = SmartSenseImageEncoder.GetEncodedImage(image, encoder.TargetImageSize, encoder.MaximumEncodedImageSize, encoder.ImagePadding, encoder.ImagePaddingColor, encoder.AllowImageToGrow)

                'Round trip to final image file type to mimick what will happen when saving image in project/comp/pgb.
                Using stream As IO.MemoryStream = New System.IO.MemoryStream()
                    processedImage.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
                    stream.Position = 0
                    ' Data receives the bitmap as decoded from PNG, not the processed bitmap,
                    ' which is disposed with its Using block.
                    imageToUse = Bitmap.FromStream(stream)
                End Using
            End Using
        End If

        If Data.Value IsNot Nothing Then Data.Value.Dispose()
        Data.Value = imageToUse
    End Sub 'UpdateData

    '* ===[ GetBytes() ]================================================================== *'
    ''' <summary>
    ''' Retrieve the byte array that represent the content of this image
    ''' </summary>
    Public Function GetBytes() As Byte()
        ' Returns the same PNG encoding that ComputeImageCrc hashes, so these bytes and DataCrc
        ' correspond.
        Return ImageToByteArray(Me.Data.Value)
    End Function 'GetBytes

#End Region '[ UpdateImageData() ]

#Region " [ Name assignment ] "

    ''' <summary>
    ''' Subclasses can override this to change the base name used for default naming.
    ''' </summary>
    Protected Overridable Function GetDefaultName() As String
    '----------------------------------------------------------------------- *'
        Return DefaultCustomImageName
    End Function 'GetDefaultName

    ''' <summary>
    ''' Without a manager, the plain default name is returned. With one, the manager makes it unique
    ''' among the images it knows about.
    ''' </summary>
    Protected Overridable Function GetDefaultNameToDisplay() As String
    '----------------------------------------------------------------------- *'
        If (Me.CustomImageManager Is Nothing) Then
            Return GetDefaultName()
        End If
        Return Me.CustomImageManager.GetUniqueCustomImageName(GetDefaultName())
    End Function 'GetDefaultNameToDisplay

#End Region '[ Name assignment ]

    Public Overrides Function ToString() As String
    '----------------------------------------------------------------------- *'
        Return Me.Name.Value
    End Function 'ToString

    ''' <summary>
    ''' A Nothing image hashes an empty array, because ReDim to -1 gives zero elements. Any other
    ''' image hashes its PNG bytes. The CRC32 hash bytes are then converted to a UInt32 with
    ''' BinaryConverter.
    ''' </summary>
    Private Shared Function ComputeImageCrc(ByVal image As Bitmap) As UInt32
    '----------------------------------------------------------------------- *'
        Dim imageContent() As Byte

        If (image Is Nothing) Then
            ReDim imageContent(-1)
        Else
            imageContent = ImageToByteArray(image)
        End If

        Return Tools.BinaryConverter.ToUInt32(New Encryption.CRC32().ComputeHash(imageContent))
    End Function 'ComputeImageCrc

    ''' <summary>
    ''' Encodes the bitmap as PNG into memory and returns a copy of the buffer. Callers must pass a
    ''' non-Nothing image.
    ''' </summary>
    Private Shared Function ImageToByteArray(ByVal image As Bitmap) As Byte()
        Dim byteArray As Byte()
        Using stream As IO.MemoryStream = New IO.MemoryStream()
            image.Save(stream, System.Drawing.Imaging.ImageFormat.Png)

            byteArray = stream.ToArray
        End Using

        Return byteArray
    End Function 'ImageToByteArray

    ''' <summary>
    ''' Writes this object to an XmlDocument inside a scope on the monitor, so
    ''' IsComputingConfigurationCrcData is True for the whole write. The Return inside Using still
    ''' disposes the scope.
    ''' </summary>
    Public Function GetConfigurationCrcData() As String Implements ISmartSenseConfigurationCrcDataProvider.GetConfigurationCrcData
        '---------------------------------------------------------------------- *'
        Using scope As New Braretix.Shared.Runtime.ConcurrentExecutionScope(Me.ConfigurationDataXmlWrittingMonitor)
            Dim xmlDoc As New System.Xml.XmlDocument()
            ObjectXmlHelper.WriteToXmlNode(Me, xmlDoc)
            Return xmlDoc.InnerXml
        End Using
    End Function 'GetConfigurationCrcData

    ''' <summary>
    ''' Hashes the UTF-8 bytes of the XML from GetConfigurationCrcData with CRC32 and converts the
    ''' hash to a UInt32. Anything that changes the written XML changes this value.
    ''' </summary>
    Public Function ComputeConfigurationCrc() As UInt32
        '---------------------------------------------------------------------- *'
        Dim rawData As Byte() = System.Text.Encoding.UTF8.GetBytes(Me.GetConfigurationCrcData())
        Return Tools.BinaryConverter.ToUInt32(New Encryption.CRC32().ComputeHash(rawData))
    End Function 'ComputeConfigurationCrc

End Class 'SmartSenseCustomImage
'* ======================================================================= *'
'* ======================================================================= *'
End Namespace
