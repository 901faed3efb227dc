' Defines a display component that shows an enumeration value as an image, as text, or as both.
' The DisplayMode property decides which other settings apply: ImageSet is operational for
' ImageOnly and TextAndImage, and TextPosition only for TextAndImage. These attributes are
' recomputed after deserialization and whenever DisplayMode changes. When the enumeration value
' changes and no image set has been chosen yet, the default image set for that enumeration is
' filled in, and ImageSet is not validated while it is non-operational.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.ValueFormating

Namespace Model.Configuration.IP.SmartSense.Default

    ''' <summary>
    ''' SmartSense default component enumeration display.
    ''' </summary>
    <Serializable()> Public Class SmartSenseEnumDisplayComponent
        Inherits SmartSenseDisplayComponent

#Region " Componant "

        Public Const DefaultComponentName As String = "Enum Display"

#End Region ' Componant

#Region " Public Properties "

        <Category("Enumeration")>
        <DisplayName("Value")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property EnumerationValue() As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                ' The keys used by these getters must match the names passed to AddProperty in
                ' InitializeProperties.
                Return Properties("EnumerationValue")
            End Get
        End Property

        <Category("Display")>
        <DisplayName("Mode")>
        <DefaultValue(SmartSenseEnumDisplayMode.ImageOnly)>
        Public ReadOnly Property DisplayMode() As GenericProperty(Of SmartSenseEnumDisplayMode)
            Get
                Return Properties("DisplayMode")
            End Get
        End Property

        ''' <summary>
        ''' The default of -1 is the value UpdateImageSetValue treats as no image set chosen. The
        ''' choices offered come from OnQueryImageSets, which CustomEnumProvider names by string.
        ''' </summary>
        <Category("Display")>
        <DisplayName("Image set")>
        <DefaultValue(-1)>
        <Operational(False)>
        <CustomEnumProvider("OnQueryImageSets", False, True)>
        Public ReadOnly Property ImageSet() As GenericProperty(Of Integer)
            Get
                Return Properties("ImageSet")
            End Get
        End Property

        <Category("Display")>
        <DisplayName("Text position")>
        <DefaultValue(SmartSenseImageTextPosition.Left)>
        <Operational(False)>
        Public ReadOnly Property TextPosition() As GenericProperty(Of SmartSenseImageTextPosition)
            Get
                Return Properties("TextPosition")
            End Get
        End Property

#End Region ' Public Properties

#Region " Construction "

        ' Constructor
        Public Sub New()
            MyClass.New(DefaultComponentName)
        End Sub

        ' Constructor
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "EnumerationValue", New SmartSenseEntityValueHolder("Enumeration", SmartSenseValueType.Enumeration, SmartSenseCategory.Unspecified, False, "UnspecifiedEnumerationValueTemplate")))
            Me.AddProperty(New GenericProperty(Of SmartSenseEnumDisplayMode)(Me, "DisplayMode"))
            Me.AddProperty(New GenericProperty(Of Integer)(Me, "ImageSet"))
            Me.AddProperty(New GenericProperty(Of SmartSenseImageTextPosition)(Me, "TextPosition"))

            Save()
        End Sub

        ' Deserialization
        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            Try
                ' ManualChange is held True while the operational attributes are recomputed from
                ' the loaded DisplayMode and saved; Finally resets it and still runs the base
                ' handler if either step throws.
                Me.ManualChange = True

                UpdateConfigurationAttributes()

                Save()

            Finally
                Me.ManualChange = False

                MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub

        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)

            ' Only changes accepted by ShouldHandleChange are acted on here, but the base handler
            ' at the end runs for every change.
            If Me.ShouldHandleChange(e) Then
                Me.ManualChange = True

                Try
                    ' Select Case True runs only the first case whose condition is True, so a
                    ' DisplayMode change never also reaches the enumeration branch.
                    Select Case True
                        Case e.RootEvent.Property Is Me.DisplayMode
                            Me.OnDisplayModeChanged(e)
                            Exit Select
                        ' A change to the holder property itself and a change to its ValueIndex
                        ' both count as an enumeration change; the IsNot Nothing check guards the
                        ' ValueIndex access.
                        Case Me.EnumerationValue IsNot Nothing AndAlso (e.RootEvent.Property Is Me.EnumerationValue OrElse e.RootEvent.Property Is Me.EnumerationValue.Value.ValueIndex)
                            Me.OnEnumerationValueChanged(e)
                            Exit Select
                    End Select
                Finally
                    Me.ManualChange = False
                End Try
            End If

            MyBase.OnPropertyChanged(e)
        End Sub

#End Region ' Construction

#Region " Privates "

        Private Sub OnDisplayModeChanged(e As PropertyValueChangedEventArgs)
            Me.UpdateImageSetAttributes()
            Me.UpdateTextPositionAttributes()
        End Sub

        Private Sub OnEnumerationValueChanged(e As PropertyValueChangedEventArgs)
            UpdateImageSetValue()
        End Sub

        Private Sub UpdateConfigurationAttributes()
            Me.UpdateImageSetAttributes()
            Me.UpdateTextPositionAttributes()
        End Sub

        Private Sub UpdateImageSetAttributes()
            Me.UpdateImageSetOperationalAttribute()
        End Sub

        Private Sub UpdateTextPositionAttributes()
            Me.UpdateTextPositionOperationalAttribute()
        End Sub

        Private Sub UpdateImageSetOperationalAttribute()
            ' Example: DisplayMode ImageOnly gives ImageSet OperationalAttribute(True) here, while
            ' TextPosition gets False below; TextAndImage makes both True, and any other mode
            ' makes both False.
            Me.ImageSet.AddAttribute(New OperationalAttribute({SmartSenseEnumDisplayMode.ImageOnly, SmartSenseEnumDisplayMode.TextAndImage}.Contains(Me.DisplayMode.Value)))
        End Sub

        Private Sub UpdateTextPositionOperationalAttribute()
            Me.TextPosition.AddAttribute(New OperationalAttribute({SmartSenseEnumDisplayMode.TextAndImage}.Contains(Me.DisplayMode.Value)))
        End Sub

        Private Sub UpdateImageSetValue()
            ' Only an ImageSet still at -1 is filled in, so an image set the user picked is never
            ' replaced by a later enumeration change.
            If Me.ImageSet.Value = -1 Then

                ' TryCast yields Nothing when the held value is not a SmartSenseEnumerationValue,
                ' and then nothing changes.
                Dim ev As SmartSenseEnumerationValue = TryCast(DirectCast(EnumerationValue.Value, SmartSenseValueHolder).GetValue(), SmartSenseEnumerationValue)
                If ev IsNot Nothing Then
                    ' If the manager has no default image set for this enumeration key, ImageSet
                    ' stays at -1.
                    Dim defaultImageSet As SmartSenseImageSet = SmartSenseStandardImageSetsManager.GetEnumerationDefaultImageSet(ev.Enumeration.Value.EnumerationFullKey.Value)
                    If defaultImageSet IsNot Nothing Then
                        Me.ImageSet.Value = defaultImageSet.Id
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The CustomEnumProvider attribute on ImageSet names this method by string, so renaming
        ''' the method breaks the image set choices. Each standard image set becomes one entry, with
        ''' its Id as the value and its Name as the label.
        ''' </summary>
        Private Function OnQueryImageSets(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim result As New List(Of PropertyEnumMember)

            For Each imageSetItem In SmartSenseStandardImageSetsManager.ImageSets
                result.Add(New PropertyEnumMember(imageSetItem.Id, imageSetItem.Name))
            Next

            Return result
        End Function

#End Region ' Privates

#Region " Overrides "

        ' Property validation.
        ' The property (prop) to validate.
        Public Overrides Sub ValidateProperty(ByVal prop As ObjectProperty)

            Select Case True
                Case prop Is Me.ImageSet ' Image set value
                    'If the property image set is not operationnal, no validation on image set property
                    Dim attr As OperationalAttribute = prop.GetAttribute(Of OperationalAttribute)(True)
                    If attr IsNot Nothing AndAlso Not attr.Operational Then
                        ' Return skips MyBase.ValidateProperty entirely, so a non-operational
                        ' ImageSet is not validated at all.
                        Return
                    End If
                Case Else
            End Select

            ' Every other property, and an operational ImageSet, goes to the base validation.
            MyBase.ValidateProperty(prop)

        End Sub

        Protected Overrides Function GetDefaultNameToDisplay() As String
            ' Returns the same constant that the parameterless constructor uses as the name.
            Return DefaultComponentName
        End Function

#End Region ' Overrides

    End Class

End Namespace
