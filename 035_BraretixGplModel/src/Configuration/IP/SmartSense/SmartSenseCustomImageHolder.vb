Option Explicit On
Option Infer Off

Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Configuration.IP.SmartSense

    <Serializable()> _
    <ObjectXmlWriter(GetType(SmartSenseCustomImageHolderXmlWriter))> _
    Public Class SmartSenseCustomImageHolder
        Inherits Braretix.Shared.Properties.Component
        Implements ISmartSenseCustomImageUser
        Implements ISmartSenseReferenceHolder

        ''' <summary>
        ''' This must match the name of OnQueryCustomImageEnumeration, because the attributes look
        ''' the method up by this string.
        ''' </summary>
        Private Const CustomImageQueryEnumerationMethod = "OnQueryCustomImageEnumeration"

        ''' <summary>
        ''' -1 is the default of the index property and means no image is selected.
        ''' </summary>
        Public Const UnspecifiedCustomImageIndex As Integer = -1

        ' Initial parameters.
        '/////////////////////////////////////////////////////////////////////////////

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' The index of the custom image.
            AddProperty(New GenericProperty(Of Integer)(Me, "CustomImageIndex"))

            ' Indicates if the image manager keeps track of the custom image usage to prevent the removal of custom images used by the component.
            AddProperty(New GenericProperty(Of Boolean)(Me, "CustomImageManagementEnabled"))
        End Sub


#Region " Custom image property "

        <XmlVisible(False)> _
        <Operational(False, PropertyOperationState.Hidden)> _
        Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Gets the index of the custom image.
        ''' </summary>
        <Category("Custom image")> _
        <DisplayName("Custom image")> _
        <DefaultValue(UnspecifiedCustomImageIndex)> _
        <CustomEnumProvider(CustomImageQueryEnumerationMethod, False, False)> _
        <BindableProperty(False)> _
        Public ReadOnly Property ReferenceIndexProperty() As GenericProperty(Of Integer) Implements ISmartSenseReferenceHolder.ReferenceIndexProperty
            Get
                Return DirectCast(Properties("CustomImageIndex"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets the property that indicates if the image manager keeps track of the custom image usage to prevent the removal of custom images used by the component.
        ''' </summary>
        <Browsable(False)> _
        <DefaultValue(True)> _
        <Cancellable(False)> _
        Public ReadOnly Property ReferenceManagementEnabledProperty() As GenericProperty(Of Boolean) Implements ISmartSenseReferenceHolder.ReferenceManagementEnabledProperty
            Get
                Return DirectCast(Properties("CustomImageManagementEnabled"), GenericProperty(Of Boolean))
            End Get
        End Property

        Protected Property ManualChange() As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(ByVal value As Boolean)
                m_ManualChange = value
            End Set
        End Property
        <NonSerialized()> _
        Private m_ManualChange As Boolean

#End Region

#Region " CustomImageManaged "

        Public ReadOnly Property CustomImageManager() As SmartSenseCustomImageManager
            Get
                Return m_CustomImageManager
            End Get
        End Property
        ''' <summary>
        ''' This field is not serialized. After deserialization the holder has no manager until
        ''' SetCustomImageManager is called again.
        ''' </summary>
        <NonSerialized()> _
        Private m_CustomImageManager As SmartSenseCustomImageManager

        ' Custom image encoder.
        '/////////////////////////////////////////////////////////////////////////////
        Public ReadOnly Property CustomImageEncoder() As SmartSenseImageEncoder
            Get
                ' The encoder is not serialized. It is created on first use, including again after
                ' deserialization.
                If Me.m_CustomImageEncoder Is Nothing Then
                    Me.m_CustomImageEncoder = New SmartSenseImageEncoder(String.Empty)
                End If
                Return Me.m_CustomImageEncoder
            End Get
        End Property
        <System.NonSerialized()> _
        Private m_CustomImageEncoder As SmartSenseImageEncoder

#End Region

        Public ReadOnly Property IsComputingConfigurationCrcData() As Boolean
            Get
                Dim provider As ISmartSenseConfigurationCrcDataProvider = Me.NearestOwner(Of ISmartSenseConfigurationCrcDataProvider)()
                ' With no owner that provides CRC data, the component is never treated as
                ' computing CRC data.
                If provider Is Nothing Then
                    Return False
                End If
                Return provider.IsComputingConfigurationCrcData
            End Get
        End Property


#Region " Constructors "

        Public Sub New(ByVal name As String)
            MyBase.New(name)

        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

        Public Sub SetCustomImageManager(ByVal customImageManager As SmartSenseCustomImageManager)
            ' Setting the same manager is a no-op, so its reference is not released and
            ' reacquired. Passing Nothing detaches the holder from the current manager.
            If Me.m_CustomImageManager Is customImageManager Then
                Return
            End If
            Dim oldCustomImageManager As SmartSenseCustomImageManager = Me.m_CustomImageManager
            Me.m_CustomImageManager = customImageManager
            Me.OnCustomImageManagerChanged(oldCustomImageManager, customImageManager)
        End Sub

        Protected Overridable Sub OnCustomImageManagerChanged(ByVal oldCustomImageManager As SmartSenseCustomImageManager, ByVal newCustomImageManager As SmartSenseCustomImageManager)
            ' The reference moves before the event handlers do. It uses the current index and
            ' flag, so the old manager drops this holder's reference and the new one takes it
            ' over. The enum list is refreshed last, after the handlers are in place.
            Me.ReleaseAndAcquireCustomImage(oldCustomImageManager, newCustomImageManager)

            If oldCustomImageManager IsNot Nothing Then
                RemoveHandler oldCustomImageManager.CustomImageAdded, AddressOf OnCustomImageAdded
                RemoveHandler oldCustomImageManager.CustomImagePropertyChanged, AddressOf OnCustomImagePropertyChanged
                RemoveHandler oldCustomImageManager.CustomImageRemoved, AddressOf OnCustomImageRemoved
            End If

            If newCustomImageManager IsNot Nothing Then
                AddHandler newCustomImageManager.CustomImageAdded, AddressOf OnCustomImageAdded
                AddHandler newCustomImageManager.CustomImagePropertyChanged, AddressOf OnCustomImagePropertyChanged
                AddHandler newCustomImageManager.CustomImageRemoved, AddressOf OnCustomImageRemoved
            End If

            ' Update the enum depending on the custom image manager.
            Me.UpdateCustomImageIndexCustomEnumProviderAttribute()
        End Sub


        Private Sub ReleaseAndAcquireCustomImage(ByVal oldCustomImageManager As SmartSenseCustomImageManager, ByVal newCustomImageManager As SmartSenseCustomImageManager)
            ' Check if the component has a custom image index set.
            Dim referenceIndex As Integer = ReferenceIndexProperty.Value
            ' A reference exists only while management is enabled and an index is set. With the
            ' flag off or the index at -1, nothing was acquired, so nothing is released or
            ' acquired here.
            If ReferenceManagementEnabledProperty.Value AndAlso referenceIndex <> UnspecifiedCustomImageIndex Then

                ' Release the reference.
                If oldCustomImageManager IsNot Nothing Then
                    oldCustomImageManager.ReleaseCustomImage(referenceIndex, Me)
                End If

                ' Acquire the new reference.
                If newCustomImageManager IsNot Nothing Then
                    newCustomImageManager.AcquireCustomImage(referenceIndex, Me)
                End If
            End If
        End Sub

        Protected Overridable Sub OnCustomImageAdded(ByVal sender As Object, ByVal e As SmartSenseCustomImageEventArgs)
            ' Update the enum depending on the custom image manager.
            Me.UpdateCustomImageIndexCustomEnumProviderAttribute()
        End Sub

        Protected Overridable Sub OnCustomImageRemoved(ByVal sender As Object, ByVal e As SmartSenseCustomImageEventArgs)
            ' If the image manager keeps track of the custom image usage to prevent the removal of custom images 
            ' used by the component, the referenced custom image cannot be removed at this point.
            If ReferenceManagementEnabledProperty.Value Then
                ' The referenced image cannot be removed while it is tracked, so only the option
                ' list is refreshed.
                Me.UpdateCustomImageIndexCustomEnumProviderAttribute()
            Else
                ' When the removed custom image is selected by the component, the current index
                ' is no longer a valid option. The value must be reset to its default value and
                ' the wrong configuration must be replaced by the default (unspecified) one.
                If Me.IsCustomImageSelected(e.CustomImage) Then
                    ' Without management no reference was acquired, so the index is reset and
                    ' saved without any release.
                    ReferenceIndexProperty.ResetToDefault()
                    ReferenceIndexProperty.Save()
                End If
            End If
        End Sub

        Protected Overridable Sub OnCustomImagePropertyChanged(ByVal sender As Object, ByVal e As SmartSenseCustomImagePropertyChangedEventArgs)
            ' Events are ignored when this holder or the changed image is not attached to a
            ' manager.
            If Me.m_CustomImageManager Is Nothing OrElse e.CustomImage.CustomImageManager Is Nothing Then
                Return
            End If

            ' On n'a rien à faire si la propriété celle des changement de valeur.
            Dim rootEvent As PropertyValueChangedEventArgs = e.RootEvent

            If Not rootEvent.ValueChanged Then
                Return
            End If

            ' While the flag is set, ShouldHandleChange skips changes raised on this component
            ' during the update. The Finally block clears it so an exception cannot leave later
            ' changes ignored.
            Me.m_ManualChange = True
            Try
                Select Case True
                    ' Select Case True runs the first case whose expression is True. Only a change
                    ' of the image's Name property object is handled, and all other properties are
                    ' ignored.
                    Case Object.ReferenceEquals(rootEvent.Property, e.CustomImage.Name)

                        Me.OnCustomImageNameChanged(e)

                End Select
            Finally
                Me.m_ManualChange = False
            End Try
        End Sub

        Private Sub OnCustomImageNameChanged(ByVal e As SmartSenseCustomImagePropertyChangedEventArgs)
            ' Updates only if the property is selected by the component and the image manager does not keep
            ' track of the custom image usage.
            Dim isImageSelected As Boolean = False
            If Me.ReferenceManagementEnabledProperty.Value Then
                ' If the image manager keeps track of the custom image usage, the referenced custom
                ' image cannot have been renamed.
                isImageSelected = True
            Else
                isImageSelected = Me.IsCustomImageSelected(e.CustomImage)
            End If

            If isImageSelected Then
                Me.UpdateCustomImageIndexCustomEnumProviderAttribute()
            End If
        End Sub

        Private Function IsCustomImageSelected(ByVal customImage As SmartSenseCustomImage) As Boolean
            If customImage Is Nothing Then
                Return False
            End If
            ' Images are matched by index only.
            Return Me.ReferenceIndexProperty.Value = customImage.Index
        End Function

        Protected Overridable Function GetUserEntityName() As String
            ' The user name is the nearest owning entity's name, or an empty string when there is
            ' none.
            Dim entity As ISmartSenseEntity = Me.NearestOwner(Of ISmartSenseEntity)()
            If entity IsNot Nothing Then
                Return entity.Name
            End If

            Return String.Empty
        End Function


        ' --- ISmartSenseCustomImageUser ---
        Private ReadOnly Property ISmartSenseCustomImageUser_Name() As String Implements ISmartSenseCustomImageUser.Name
            Get
                Return Me.GetUserEntityName()
            End Get
        End Property

        ' --- ISmartSenseReferenceHolder ---

        Private Function ISmartSenseReferenceHolder_GetReference() As Object Implements ISmartSenseReferenceHolder.GetReference
            Return Me.GetCustomImage()
        End Function

        Public Function GetCustomImage() As SmartSenseCustomImage Implements ISmartSenseCustomImageUser.GetCustomImage
            If Me.CustomImageManager Is Nothing Then
                Return Nothing
            End If
            ' Do not return the current custom image if the reference management is disabled.
            If Not ReferenceManagementEnabledProperty.Value Then
                ' With management disabled this returns Nothing even when an index is set. In that
                ' case UpdateCustomImageData(bitmap) does nothing and the CRC export writes no
                ' image node.
                Return Nothing
            End If

            If ReferenceIndexProperty.Value = UnspecifiedCustomImageIndex Then
                Return Nothing
            End If

            Return Me.CustomImageManager.GetCustomImage(ReferenceIndexProperty.Value)
        End Function
        Public Sub UpdateCustomImageData(ByVal image As System.Drawing.Bitmap)
            Me.UpdateCustomImageData(Me.GetCustomImage(), image)
        End Sub

        Public Sub UpdateCustomImageData(ByVal customImage As SmartSenseCustomImage, ByVal image As System.Drawing.Bitmap)
            ' A missing image is ignored and no data is updated.
            If customImage Is Nothing Then
                Return
            End If

            customImage.UpdateData(image, CustomImageEncoder)
        End Sub

        Protected Function OnQueryCustomImageEnumeration(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim result As New List(Of PropertyEnumMember)
            Dim hasValue As Boolean = False

            ' Adds the custom image from the custom image manager.
            If Me.CustomImageManager IsNot Nothing Then
                For Each customImage As SmartSenseCustomImage In Me.CustomImageManager.CustomImages
                    ' Each option uses the image index as its value and the current name as its
                    ' label.
                    result.Add(New PropertyEnumMember(customImage.Index, customImage.Name.Value))

                    If ReferenceIndexProperty.Value = customImage.Index Then
                        ' The selected custom image is found.
                        hasValue = True
                    End If
                Next
            End If

            ' If the image manager does not keep track of the custom image usage, then the referenced custom image
            ' can be removed at this point.
            If Not ReferenceManagementEnabledProperty.Value OrElse Me.CustomImageManager Is Nothing Then

                ' Adds the current custom image index is not available through the image manager.
                If Not hasValue Then
                    If ReferenceIndexProperty.Value <> UnspecifiedCustomImageIndex Then
                        ' A blank label marks an index that the manager no longer lists.
                        result.Add(New PropertyEnumMember(ReferenceIndexProperty.Value, " "))
                    Else
                        ' No custom image selected.
                        result.Add(New PropertyEnumMember(-1, "<No image>"))
                    End If
                End If
            End If
            Return result
        End Function

        Private Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
            ' This skips changes made during our own handling, changes whose old and new values
            ' are equal, and changes made while deserializing. In those cases no reference is
            ' acquired or released.
            If Me.ManualChange Then
                Return False
            End If

            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
                Return False
            End If

            If Me.InDeserializationProcess Then
                Return False
            End If
            Return True
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            If Me.ShouldHandleChange(e) Then
                ' The flag is set so that changes made while handling this one are not processed
                ' again. Finally clears it even if acquiring or releasing throws.
                Me.ManualChange = True
                Try
                    Select Case True
                        Case Object.ReferenceEquals(e.Property, ReferenceIndexProperty)
                            Me.OnCustomImageIndexChanged(e)

                        Case Object.ReferenceEquals(e.Property, ReferenceManagementEnabledProperty)
                            Me.OnCustomImageManagementEnabledChanged(e)
                    End Select
                Finally
                    Me.ManualChange = False
                End Try
            End If
            ' The base handler always runs, even when the change is skipped above.
            MyBase.OnPropertyChanged(e)
        End Sub

        Private Sub OnCustomImageIndexChanged(ByVal e As PropertyValueChangedEventArgs)
            ' Update the references to custom images if the reference management is enabled.
            If ReferenceManagementEnabledProperty.Value AndAlso Me.CustomImageManager IsNot Nothing Then
                ' The old index is released before the new one is acquired. For example, changing
                ' 3 to 5 releases image 3 and acquires image 5. Changing -1 to 5 only acquires,
                ' and changing 5 to -1 only releases.
                If e.OldValue <> UnspecifiedCustomImageIndex Then
                    Me.CustomImageManager.ReleaseCustomImage(CInt(e.OldValue), Me)
                End If

                If e.NewValue <> UnspecifiedCustomImageIndex Then
                    Me.CustomImageManager.AcquireCustomImage(CInt(e.NewValue), Me)
                End If
            End If
        End Sub

        Private Sub OnCustomImageManagementEnabledChanged(ByVal e As PropertyValueChangedEventArgs)
            ' Update the references to custom images.
            If Me.CustomImageManager IsNot Nothing AndAlso ReferenceIndexProperty.Value <> UnspecifiedCustomImageIndex Then
                ' Turning the flag on acquires the current image and turning it off releases it.
                ' This keeps exactly one reference while management is enabled with a manager and
                ' a set index.
                If ReferenceManagementEnabledProperty.Value Then
                    Me.CustomImageManager.AcquireCustomImage(ReferenceIndexProperty.Value, Me)
                Else
                    Me.CustomImageManager.ReleaseCustomImage(ReferenceIndexProperty.Value, Me)
                End If
            End If

            ' Update the enum depending on the custom image manager.
            Me.UpdateCustomImageIndexCustomEnumProviderAttribute()
        End Sub

        Private Sub UpdateCustomImageIndexCustomEnumProviderAttribute()
            ' The third argument is True only when management is enabled and a manager is present.
            Dim enableCustomQueryEnum As Boolean = Me.ReferenceManagementEnabledProperty.Value AndAlso Me.CustomImageManager IsNot Nothing
            Me.ReferenceIndexProperty.AddAttribute(New CustomEnumProviderAttribute(CustomImageQueryEnumerationMethod, False, enableCustomQueryEnum))
        End Sub

    End Class

    Public Class SmartSenseCustomImageHolderXmlWriter
        Inherits ComponentXmlWriter

        Public Shadows Property ObjectToWrite() As SmartSenseCustomImageHolder
            Get
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseCustomImageHolder)
            End Get
            Set(ByVal value As SmartSenseCustomImageHolder)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            ' This writer also accepts types derived from the holder.
            Return GetType(SmartSenseCustomImageHolder).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The index is left out of the CRC export. Instead, WriteVirtualPropertiesToXmlNode
        ''' appends the referenced image's own CRC.
        ''' </summary>
        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
            ' The custom image index is not written when the XML export is used for the CRC calculation.
            If Object.ReferenceEquals(prop, Me.ObjectToWrite.ReferenceIndexProperty) AndAlso Me.ObjectToWrite.IsComputingConfigurationCrcData Then
                Return
            End If
            MyBase.WritePropertyToXmlNode(prop, node)
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToXmlNode(ByVal node As System.Xml.XmlNode)
            MyBase.WriteVirtualPropertiesToXmlNode(node)
            ' Saves the custom image CRC data if the XML export is used for the CRC calculation.
            If Me.ObjectToWrite.IsComputingConfigurationCrcData Then
                Dim image As SmartSenseCustomImage = Me.ObjectToWrite.GetCustomImage()
                If image Is Nothing Then
                    ' No CustomImageCrc node is written when GetCustomImage returns Nothing: no
                    ' manager, management disabled, or the index unspecified.
                    Return
                End If
                Dim customImageCrcNode As System.Xml.XmlNode = Braretix.Shared.Xml.XmlTools.AppendElement(node, "CustomImageCrc")
                ' The CRC is written as the text of its ToString().
                customImageCrcNode.InnerText = image.ComputeConfigurationCrc().ToString()
            End If
        End Sub
    End Class
End Namespace
