' Keeps a project's SmartSense custom images in an owned collection and relays that collection's
' insert, property-change and remove notifications as the manager's own events. New images get
' indexes in the inclusive range 150 to 239. GetNextAvailableIndex scans upward from a start point
' and wraps around once, and GetUniqueCustomImageName adds an increasing number to a name until it
' no longer matches an existing one. Users acquire and release images by index, and removing an
' image strips all its users before the image is detached. After deserialization, SetObjectData
' rewires the collection hooks, and a completion callback prunes images that have no data and no
' users.
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Configuration.IP.SmartSense

    <Serializable()>
    Public Class SmartSenseCustomImageManager : Inherits SerializableObject : Implements IResourceManagerProvider

#Region "Public constants"

        ''' <summary>
        ''' Keys into BuiltInImageEncoders; the Logo value matches BuiltInCustomImageLogo, but the
        ''' two live in different dictionaries, so they never clash.
        ''' </summary>
        Public Const BuiltInImageEncoderKeyLogo As String = "Logo"
        Public Const BuiltInImageEncoderKeyCustomImage As String = "CustomImage"

        ''' <summary>
        ''' Names of the images created by LoadBuiltInCustomImages in the shared BuiltInCustomImages
        ''' collection, not in any manager's own collection.
        ''' </summary>
        Public Const BuiltInCustomImageDefaultLogo As String = "DefaultLogo"
        Public Const BuiltInCustomImageLegacyLogo As String = "LegacyLogo"
        Public Const BuiltInCustomImageLegacyCustomImage As String = "LegacyCustomImage"

        Public Const BuiltInCustomImageLogo As String = "Logo"
        Public Const BuiltInCustomImageCustomImage As String = "CustomImage"

        ''' <summary>
        ''' The range is inclusive on both ends, giving 239 - 150 + 1 = 90 usable slots;
        ''' GetNextAvailableIndex and ValidateCustomImageIndexRange both rely on it.
        ''' </summary>
        Public Const CustomImageMinimumIndex As Integer = 150
        Public Const CustomImageMaximumIndex As Integer = 239

#End Region

#Region "Private members"

        ''' <summary>
        ''' Serialized under this element name; SetObjectData repopulates it, and every property
        ''' chain below starts from it.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("SmartSenseCommonResource")>
        Private m_CommonResource As SmartSenseCommonResource

        ''' <summary>
        ''' May come back Nothing from older streams; SetObjectData replaces it with an empty
        ''' collection in that case.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("SmartSenseCustomImages")>
        Private m_CustomImages As SmartSenseCustomImageCollection

        ''' <summary>
        ''' True from the deserialization constructor until OnDeserializationProcessCompleted; while
        ''' set, the Inserting hook skips the index range check so loaded images with out-of-range
        ''' indexes are accepted.
        ''' </summary>
        <NonSerialized()>
        Private m_InDeserializationProcess As Boolean

#End Region

#Region "Shared members"

        ''' <summary>
        ''' Shared by every manager and not serialized; filled on the first read of
        ''' BuiltInImageEncoders.
        ''' </summary>
        <NonSerialized()>
        Private Shared _BuiltInImageEncoders As New Dictionary(Of String, SmartSenseImageEncoder)
        Public Shared ReadOnly Property BuiltInImageEncoders As Dictionary(Of String, SmartSenseImageEncoder)
            Get
                ' An empty dictionary is the signal to load; the load adds two entries, so later
                ' reads skip it.
                If _BuiltInImageEncoders.Count = 0 Then
                    LoadBuiltInImageEncoders()
                End If
                Return _BuiltInImageEncoders
            End Get
        End Property

        <NonSerialized()>
        Private Shared _BuiltInCustomImages As New SmartSenseCustomImageCollection()
        Public Shared ReadOnly Property BuiltInCustomImages As SmartSenseCustomImageCollection
            Get
                ' Same lazy pattern as the encoders; LoadBuiltInCustomImages adds five images, so
                ' this runs once while the collection stays non-empty.
                If _BuiltInCustomImages.Count = 0 Then
                    LoadBuiltInCustomImages()
                End If
                Return _BuiltInCustomImages
            End Get
        End Property

#End Region

#Region "Public properties"

        ''' <summary>
        ''' Each property in this chain (CommonResource, ResourceManager, Project, DevicePlatform)
        ''' returns Nothing as soon as one link is missing, so callers must expect Nothing rather
        ''' than an exception.
        ''' </summary>
        Public ReadOnly Property DevicePlatform As Platform
            Get
                Return If(Project Is Nothing, Nothing, Project.DevicePlatform)
            End Get
        End Property

        Public ReadOnly Property Project As Project
            Get
                Return If(ResourceManager Is Nothing, Nothing, ResourceManager.Project)
            End Get
        End Property

        Public ReadOnly Property ResourceManager As ResourceManager Implements IResourceManagerProvider.ResourceManager
            Get
                Return If(CommonResource Is Nothing, Nothing, CommonResource.ResourceManager)
            End Get
        End Property

        Public ReadOnly Property CommonResource As SmartSenseCommonResource
            Get
                Return m_CommonResource
            End Get
        End Property

        Public ReadOnly Property CustomImages As SmartSenseCustomImageCollection
            Get
                Return m_CustomImages
            End Get
        End Property

#End Region

#Region "Events"

        Public Event CustomImageAdded(sender As Object, e As SmartSenseCustomImageEventArgs)
        Public Event CustomImagePropertyChanged(sender As Object, e As SmartSenseCustomImagePropertyChangedEventArgs)
        Public Event CustomImageRemoved(sender As Object, e As SmartSenseCustomImageEventArgs)

        Public Event CustomImageUserAdded(sender As Object, e As SmartSenseCustomImageUserAddedEventArgs)
        Public Event CustomImageUserRemoved(sender As Object, e As SmartSenseCustomImageUserRemovedEventArgs)

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Wiring order matters: the owner and unique-name rule are set before the hooks, so every
        ''' later insert is validated and attached to this manager.
        ''' </summary>
        Public Sub New(commonResource As SmartSenseCommonResource)
            Me.m_CommonResource = commonResource

            ' If the common resource has no project yet, platform changes are never forwarded to
            ' the images of this instance.
            If Me.Project IsNot Nothing Then
                AddHandler Me.Project.DevicePlatformChanged, AddressOf OnProjectDevicePlatformChanged
            End If

            Me.m_CustomImages = New SmartSenseCustomImageCollection()
            Me.m_CustomImages.SetOwner(Me)

            Me.m_CustomImages.EnsureNamesUnique = True

            ' Initialize the CollectionChanged hooks
            AddHandler Me.m_CustomImages.Inserting, AddressOf OnSmartSenseCustomImageAdding
            ' Inserting runs the range check before the image lands, Inserted then attaches the
            ' manager and raises CustomImageAdded, and Removed detaches it.
            AddHandler Me.m_CustomImages.Inserted, AddressOf OnSmartSenseCustomImageAdded
            AddHandler Me.m_CustomImages.ItemPropertyChanged, AddressOf OnSmartSenseCustomImageItemPropertyChanged
            AddHandler Me.m_CustomImages.Removed, AddressOf OnSmartSenseCustomImageRemoved
        End Sub

#End Region

#Region "Deserialization constructor"

        ''' <summary>
        ''' Field values are restored later in SetObjectData; here the constructor only arranges the
        ''' end-of-graph callback. If neither the streaming context nor the injection monitor yields
        ''' a DeserializationStreamingContext, the flag stays False, so inserts are range-checked
        ''' and empty images are never pruned.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            Dim deserializationStubContext = TryCast(context.Context, DeserializationStreamingContext)

            If deserializationStubContext Is Nothing Then
                DeserializationStreamingContextInjectionMonitor.TryGetDeserializationStreamingContext(deserializationStubContext)
            End If

            If deserializationStubContext IsNot Nothing Then
                m_InDeserializationProcess = True
                deserializationStubContext.RegisterDeserializationProcessCompletedCallback(AddressOf Me.OnDeserializationProcessCompleted)
            End If

        End Sub

#End Region

#Region "Private shared methods"

        ''' <summary>
        ''' The logo encoder targets 210 by 90 pixels, and the custom-image encoder takes
        ''' SmartSenseImageEncoder's default size; both use zero padding.
        ''' </summary>
        Private Shared Sub LoadBuiltInImageEncoders()

            Dim logoImageEncoder = New SmartSenseImageEncoder(String.Empty)
            logoImageEncoder.TargetImageSize = New Size(210, 90)
            logoImageEncoder.ImagePadding = 0
            _BuiltInImageEncoders(BuiltInImageEncoderKeyLogo) = logoImageEncoder

            Dim customImageEncoder = New SmartSenseImageEncoder(String.Empty)
            customImageEncoder.TargetImageSize = New Size(SmartSenseImageEncoder.DefaultTargetImageSizeWidth, SmartSenseImageEncoder.DefaultTargetImageSizeHeight)
            customImageEncoder.ImagePadding = 0
            _BuiltInImageEncoders(BuiltInImageEncoderKeyCustomImage) = customImageEncoder

        End Sub

        ''' <summary>
        ''' Each image's index is the collection count just before its Add, so the five built-ins
        ''' get 0 to 4 in order: DefaultLogo 0, LegacyLogo 1, LegacyCustomImage 2, Logo 3,
        ''' CustomImage 4. They sit in the unhooked shared collection, so the 150 to 239 check never
        ''' sees them.
        ''' </summary>
        Private Shared Sub LoadBuiltInCustomImages()

            ' Default Logo
            Dim logoCustomImage = New SmartSenseCustomImage(BuiltInCustomImageDefaultLogo, _BuiltInCustomImages.Count)

            ' ReSharper disable once ExplicitCallerInfoArgument
            logoCustomImage.UpdateData(OdmInfo.SmartSenseCompanyLogo)

            _BuiltInCustomImages.Add(logoCustomImage)

            ' Unlike DefaultLogo, this and the later images pass an encoder; reading
            ' BuiltInImageEncoders here loads the encoders first if needed.
            logoCustomImage = New SmartSenseCustomImage(BuiltInCustomImageLegacyLogo, _BuiltInCustomImages.Count)

            ' ReSharper disable once ExplicitCallerInfoArgument
            logoCustomImage.UpdateData(OdmInfo.SmartSenseLegacyCompanyLogo, BuiltInImageEncoders(BuiltInImageEncoderKeyLogo))
            _BuiltInCustomImages.Add(logoCustomImage)

            ' Legacy images
            Dim customImage = New SmartSenseCustomImage(BuiltInCustomImageLegacyCustomImage, _BuiltInCustomImages.Count)

            ' ReSharper disable once ExplicitCallerInfoArgument
            customImage.UpdateData(OdmInfo.SmartSenseLegacyCustomImage, BuiltInImageEncoders(BuiltInImageEncoderKeyCustomImage))
            _BuiltInCustomImages.Add(customImage)

            ' Shipping images
            logoCustomImage = New SmartSenseCustomImage(BuiltInCustomImageLogo, _BuiltInCustomImages.Count)

            ' ReSharper disable once ExplicitCallerInfoArgument
            logoCustomImage.UpdateData(OdmInfo.SmartSenseCompanyLogo, BuiltInImageEncoders(BuiltInImageEncoderKeyLogo))
            _BuiltInCustomImages.Add(logoCustomImage)

            customImage = New SmartSenseCustomImage(BuiltInCustomImageCustomImage, _BuiltInCustomImages.Count)

            ' ReSharper disable once ExplicitCallerInfoArgument
            customImage.UpdateData(OdmInfo.SmartSenseCustomImage, BuiltInImageEncoders(BuiltInImageEncoderKeyCustomImage))
            _BuiltInCustomImages.Add(customImage)
        End Sub

#End Region

#Region "Event Handlers"


        ''' <summary>
        ''' Runs on Project.DevicePlatformChanged and pushes the project's current platform into
        ''' every image in this manager.
        ''' </summary>
        Private Sub OnProjectDevicePlatformChanged(sender As Object, e As EventArgs)
            For Each customImage In Me.CustomImages
                customImage.ChangeDevicePlatform(Me.DevicePlatform)
            Next
        End Sub

#End Region

#Region "Setup custom images"

        ''' <summary>
        ''' Calls SetupCustomImage on each image in collection order; it does nothing when the
        ''' collection is empty.
        ''' </summary>
        Public Sub SetupCustomImages()
            For Each customImage In Me.CustomImages

                customImage.SetupCustomImage()

            Next

        End Sub

#End Region

#Region "Event Overrides"

        ''' <summary>
        ''' Overridable raise points, so a subclass can intercept the notifications relayed from the
        ''' collection hooks.
        ''' </summary>
        Protected Overridable Sub OnCustomImageAdded(e As SmartSenseCustomImageEventArgs)
            RaiseEvent CustomImageAdded(Me, e)
        End Sub

        Protected Overridable Sub OnCustomImagePropertyChanged(e As SmartSenseCustomImagePropertyChangedEventArgs)
            RaiseEvent CustomImagePropertyChanged(Me, e)
        End Sub

        Protected Overridable Sub OnCustomImageRemoved(e As SmartSenseCustomImageEventArgs)
            RaiseEvent CustomImageRemoved(Me, e)
        End Sub

#End Region

#Region "Deserialization Process Completed Overridable Override"

        ''' <summary>
        ''' The flag is cleared before pruning, so any insert made from here on is range-checked.
        ''' Pruning removes only images whose Data value is Nothing and that have no users.
        ''' </summary>
        Protected Overridable Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)

            m_InDeserializationProcess = False

            Me.TryRemoveEmptyCustomImages()

        End Sub

#End Region

#Region "Serialization"

        ''' <summary>
        ''' No fields are added here; the base class writes the attributed members.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

#End Region

#Region "Deserialization"


        ''' <summary>
        ''' Runs after the base has restored the fields. It repeats the constructor's wiring because
        ''' neither event handlers nor the owner link are restored from the stream.
        ''' </summary>
        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)

            'Restore any handler dropped during serialization

            If Me.Project IsNot Nothing Then
                AddHandler Me.Project.DevicePlatformChanged, AddressOf OnProjectDevicePlatformChanged
            End If

            ' Handle upgrade of old projects: The m_CustomImages will be null since it was not
            ' serialized in version <= 2.b
            If Me.m_CustomImages Is Nothing Then
                Me.m_CustomImages = New SmartSenseCustomImageCollection()
            End If

            ' Applied whether the collection came from the stream or was just created, so both
            ' paths behave like a freshly constructed manager.
            Me.m_CustomImages.SetOwner(Me)

            Me.m_CustomImages.EnsureNamesUnique = True

            ' Initialize the CollectionChanged hooks

            AddHandler Me.m_CustomImages.Inserting, AddressOf OnSmartSenseCustomImageAdding
            AddHandler Me.m_CustomImages.Inserted, AddressOf OnSmartSenseCustomImageAdded
            AddHandler Me.m_CustomImages.ItemPropertyChanged, AddressOf OnSmartSenseCustomImageItemPropertyChanged
            AddHandler Me.m_CustomImages.Removed, AddressOf OnSmartSenseCustomImageRemoved

        End Sub

#End Region

#Region "eCustomImage Additions"

        Private Sub OnSmartSenseCustomImageAdding(sender As Object,
                                                  e As CancelPowerListEventArgs(Of SmartSenseCustomImage))

            ' Outside deserialization, an index outside 150 to 239 makes
            ' ValidateCustomImageIndexRange throw IndexOutOfRangeException from inside this
            ' Inserting handler.
            If Not m_InDeserializationProcess Then
                ' Only validate the index range for newly created eCustomImages
                ' This prevents loading a project with a eCustomImage with an out of range index
                ValidateCustomImageIndexRange(e.Element)
            End If
        End Sub

        Private Sub OnSmartSenseCustomImageAdded(sender As Object, e As PowerListEventArgs(Of SmartSenseCustomImage))

            ' Links the inserted image back to this manager before CustomImageAdded is raised, so
            ' listeners see an attached image.
            e.Element.SetCustomImageManager(Me, True)


            OnCustomImageAdded(New SmartSenseCustomImageEventArgs(e.Element))

        End Sub

        Private Sub OnSmartSenseCustomImageItemPropertyChanged(sender As Object, e As ItemPropertyValueChangedEventArgs)

            ' e.ItemIndex is a position in the collection, not an image's Index, so this uses the
            ' collection's indexer rather than GetCustomImage.
            Dim customImage = CustomImages(e.ItemIndex)

            ' Can be null if custom image is in a list item being dropped
            If customImage Is Nothing Then Exit Sub

            OnCustomImagePropertyChanged(New SmartSenseCustomImagePropertyChangedEventArgs(customImage,
                                                                                          e.Property,
                                                                                          e, e.OldValue,
                                                                                          e.NewValue))
        End Sub

#End Region

#Region "eCustomImage Removals"

        ''' <summary>
        ''' CustomImageRemoved is raised first, while the image still has its users and manager.
        ''' Users are then removed from the last position down to 0 so that each removal does not
        ''' shift the positions still to be visited. Finally the image is detached.
        ''' </summary>
        Private Sub OnSmartSenseCustomImageRemoved(sender As Object, e As PowerListEventArgs(Of SmartSenseCustomImage))

            OnCustomImageRemoved(New SmartSenseCustomImageEventArgs(e.Element))

            For i As Integer = e.Element.Users.Count - 1 To 0 Step -1
                e.Element.Users.Remove(e.Element.Users(i))
            Next

            e.Element.SetCustomImageManager(Nothing, False)

        End Sub

#End Region

#Region "eCustomImage retrieval"

        ''' <summary>
        ''' Matches names with an invariant culture, case-insensitive comparison, so "Logo" and
        ''' "LOGO" collide; it returns the first match or Nothing.
        ''' </summary>
        Public Function GetCustomImage(name As String) As SmartSenseCustomImage

            Return Me.CustomImages.FirstOrDefault(
                Function(g) _
                    [String].Equals(g.Name.Value, name, StringComparison.InvariantCultureIgnoreCase))

        End Function

        ''' <summary>
        ''' Matches the image's Index property, not its position in the collection; it returns
        ''' Nothing when the index is free.
        ''' </summary>
        Public Function GetCustomImage(index As Integer) As SmartSenseCustomImage
            Return Me.CustomImages.FirstOrDefault(
                Function(g) g.Index = index)
        End Function

        ''' <summary>
        ''' A start below 150 is raised to 150. Example: with 150 and 151 taken, a start of 0 checks
        ''' 150, then 151, and returns 152. Example with wrapping: start 238 with 238 and 239 taken
        ''' steps to 240, wraps to 150, and returns 150 if it is free. If every slot is taken, the
        ''' scan passes 239, wraps to 150, and throws NoMoreSmartSenseCustomImageAvailableException
        ''' on the next step, once the index is back at or above the start.
        ''' </summary>
        Public Function GetNextAvailableIndex(startIndex As Integer) As Integer

            If startIndex < CustomImageMinimumIndex Then startIndex = CustomImageMinimumIndex
            Dim hasRequestedIndexWrapped As Boolean = False
            Dim nextAvailableIndex = startIndex

            'if there is an index already in use then find next available
            While GetCustomImage(nextAvailableIndex) IsNot Nothing

                nextAvailableIndex += 1

                'if we have followed the indexes around to the original index we checked...
                If hasRequestedIndexWrapped AndAlso nextAvailableIndex >= startIndex Then _
                    Throw New NoMoreSmartSenseCustomImageAvailableException()

                If nextAvailableIndex > CustomImageMaximumIndex Then
                    'then wrap back to the first index at least once...
                    nextAvailableIndex = CustomImageMinimumIndex
                    hasRequestedIndexWrapped = True
                End If
            End While

            Return nextAvailableIndex

        End Function

        ''' <summary>
        ''' A null or empty name becomes "Custom Image". The name is tried unchanged first; on each
        ''' case-insensitive collision the parsed identifier's index is raised by 1 (starting from 0
        ''' when the name carries none) and re-rendered until GetCustomImage finds no match.
        ''' </summary>
        Public Function GetUniqueCustomImageName(name As String) As String

            If [String].IsNullOrEmpty(name) Then name = "Custom Image"

            Dim uniqueName = name
            Dim incrementalIdentifier = SmartSenseIncrementalIdentifier.GetIncrementalIdentifier(name)

            If Not incrementalIdentifier.Index.HasValue Then _
                incrementalIdentifier.Index = 0

            'if the name already exists
            While GetCustomImage(uniqueName) IsNot Nothing
                'increment name until it no longer exists
                incrementalIdentifier.Index += 1
                uniqueName = incrementalIdentifier.ToString()
            End While

            Return uniqueName

        End Function

#End Region

#Region "eCustomImage Add/Remove"


        ''' <summary>
        ''' Keeps the image's own index and replaces any image already at that index.
        ''' </summary>
        Public Sub AddCustomImage(customImage As SmartSenseCustomImage)
            AddCustomImage(customImage, False)
        End Sub

        Public Sub AddCustomImage(customImage As SmartSenseCustomImage, acquireNextIndex As Boolean)

            ' GetNextAvailableIndex(0) is raised to 150, so the image takes the lowest free index
            ' and nothing is replaced.
            If acquireNextIndex Then

                customImage.ChangeIndex(GetNextAvailableIndex(0))
                m_CustomImages.Add(customImage)
                Return

            End If

            ' Replacement path: the old image leaves through Remove, which triggers the Removed
            ' hook that strips its users and detaches it, before the new image is added.
            Dim existingCustomImage = GetCustomImage(customImage.Index)

            If existingCustomImage IsNot Nothing Then _
                m_CustomImages.Remove(existingCustomImage)

            m_CustomImages.Add(customImage)

        End Sub

        ''' <summary>
        ''' Returns the collection's Remove result; the Removed hook does the user cleanup.
        ''' </summary>
        Public Function RemoveCustomImage(customImage As SmartSenseCustomImage) As Boolean
            Return m_CustomImages.Remove(customImage)
        End Function

        ' This signature is used when custom image user is destroyed to force removal
        ' of custom image if it is empty
        Public Function TryRemoveCustomImageIfUnused(index As Integer) As Boolean
            ' This overload returns False when no image holds the index.
            Dim customImage = GetCustomImage(index)

            If customImage Is Nothing Then
                Return False
            End If

            Return TryRemoveCustomImageIfUnused(customImage)
        End Function

        ''' <summary>
        ''' The image is removed only when its Users list is empty; otherwise the call returns False
        ''' and nothing changes.
        ''' </summary>
        Public Function TryRemoveCustomImageIfUnused(customImage As SmartSenseCustomImage) As Boolean
            If customImage.Users.Count = 0 Then
                Return RemoveCustomImage(customImage)
            End If

            Return False
        End Function

        Private Sub TryRemoveEmptyCustomImages()

            ' ToList takes a snapshot, so removals inside the loop do not change the sequence
            ' being enumerated; images that still have users survive.
            For Each customImage In (From ci In CustomImages Where ci.Data.Value Is Nothing).ToList()

                TryRemoveCustomImageIfUnused(customImage)

            Next
        End Sub

        'Called when custom image grid is first displayed
        Public Function AcquireCustomImage(index As Integer, user As ISmartSenseCustomImageUser) As Boolean
            ' Returns True only when the user is newly added. It returns False both for an unused
            ' index and for a user that is already registered, so a duplicate user is never added
            ' twice.
            Dim customImageToAcquire = GetCustomImage(index)

            If customImageToAcquire Is Nothing Then
                Return False
            End If

            If Not customImageToAcquire.Users.Contains(user) Then
                customImageToAcquire.Users.Add(user)
            Else
                Return False
            End If

            Return True
        End Function

        'Releases all custom images from custom image manager and users
        Public Sub ReleaseCustomImage(index As Integer)
            ' Users are removed from the last position down so that each removal leaves the
            ' positions still to be visited unchanged; the image itself is not removed directly
            ' here.
            Dim customImageToRelease = GetCustomImage(index)

            If customImageToRelease IsNot Nothing Then

                ' This will cause the event UserRemoved and TryRemoveCustomImageIfUnused

                For i As Integer = customImageToRelease.Users.Count - 1 To 0 Step -1
                    customImageToRelease.Users.Remove(customImageToRelease.Users(i))
                Next
            End If
        End Sub

        'Releases specified user from custom image user list
        'Triggers change notification to property grid
        Public Sub ReleaseCustomImage(index As Integer, user As ISmartSenseCustomImageUser)
            ' Does nothing when no image holds the index; removing a user that is not in the list
            ' is left to the Users collection.
            Dim customImageToRelease = GetCustomImage(index)

            If customImageToRelease IsNot Nothing Then _
                customImageToRelease.Users.Remove(user)

            ' Must be handled in customImage.Users to catch PowerList.Removed event
            ' This method is not called everytime a user is no longer using a eCustomImage

        End Sub

#End Region

#Region "Custom image user control manipulations"

        ''' <summary>
        ''' Public entry points for other code to raise the user events; nothing in this class calls
        ''' them itself.
        ''' </summary>
        Public Sub NotifyCustomImageUserAdded(e As SmartSenseCustomImageUserAddedEventArgs)
            OnCustomImageUserAdded(e)
        End Sub

        Private Sub OnCustomImageUserAdded(e As SmartSenseCustomImageUserAddedEventArgs)
            RaiseEvent CustomImageUserAdded(Me, e)
        End Sub


        Public Sub NotifyCustomImageUserRemoved(e As SmartSenseCustomImageUserRemovedEventArgs)
            OnCustomImageUserRemoved(e)
        End Sub


        Private Sub OnCustomImageUserRemoved(e As SmartSenseCustomImageUserRemovedEventArgs)
            RaiseEvent CustomImageUserRemoved(Me, e)
        End Sub

#End Region

#Region "eCustomImage Creation"

        ''' <summary>
        ''' Takes the lowest free index from 150 upward, and throws
        ''' NoMoreSmartSenseCustomImageAvailableException when all 90 slots are taken.
        ''' </summary>
        Public Function CreateCustomImage() As SmartSenseCustomImage
            Dim nextAvailableIndex = GetNextAvailableIndex(CustomImageMinimumIndex)
            Return CreateCustomImage(nextAvailableIndex)
        End Function

        ''' <summary>
        ''' An index that is already in use returns the existing image instead of creating one. A
        ''' new image goes through AddCustomImage with its index kept, so the Inserting hook
        ''' range-checks it.
        ''' </summary>
        Public Function CreateCustomImage(index As Integer) As SmartSenseCustomImage

            Dim existingCustomImage = GetCustomImage(index)

            If existingCustomImage IsNot Nothing Then _
                Return existingCustomImage

            Dim newCustomImage = New SmartSenseCustomImage(index)
            AddCustomImage(newCustomImage)

            Return newCustomImage

        End Function

#End Region

#Region "Validation"

        ''' <summary>
        ''' Both bounds are inclusive: 150 and 239 pass, while 149 and 240 throw.
        ''' </summary>
        Private Sub ValidateCustomImageIndexRange(customImage As SmartSenseCustomImage)
            If customImage.Index < CustomImageMinimumIndex OrElse customImage.Index > CustomImageMaximumIndex Then _
                Throw _
                    New IndexOutOfRangeException(
                        String.Format("Image index of {0} is out of range.", customImage.Index))
        End Sub

#End Region

#Region "Duplicate public method"

        ''' <summary>
        ''' The copy gets the lowest free index from CreateCustomImage, so it never overwrites an
        ''' existing image.
        ''' </summary>
        Public Function DuplicateCustomImage(source As SmartSenseCustomImage) As SmartSenseCustomImage

            If source Is Nothing Then Return Nothing

            Dim destination As SmartSenseCustomImage = CreateCustomImage()

            ' The current validator setting is saved so the Finally block restores it exactly,
            ' even if CopyTo throws partway through.
            Dim propertyValidatorsEnabled = destination.PropertyValidatorsEnabled

            'before attempting to set the name we must not use the validator
            destination.PropertyValidatorsEnabled = False

            Try
                source.CopyTo(destination)
            Finally
                'restore validators
                destination.PropertyValidatorsEnabled = propertyValidatorsEnabled
            End Try

            ' After CopyTo the destination carries the source's name, so a fresh name is derived
            ' from it; the validators are back on when this value is set.
            destination.Name.Value = GetUniqueCustomImageName(source.Name.Value)

            ' Save is called only after the name is made unique, so the first saved state already
            ' has a non-colliding name.
            destination.Save()

            Return destination

        End Function

#End Region

    End Class

End Namespace
