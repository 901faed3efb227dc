' Shared base for user-defined smart sense edit and display components, together with the two
' concrete kinds, which differ only in their default name. The base adds a Description property
' and reaches the common resource and value manager through its owning entity. It runs a pending
' configuration compilation before validating, and it refills an emptied name with the subclass
' default. It also builds the timeout and precision choice lists from enum descriptions and caches
' them: the timeouts once for all instances, the precisions per instance.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Compilation
Imports Braretix.Shared
Imports Braretix.Shared.Properties

Namespace Configuration

    Namespace IP
        Namespace SmartSense

            <Serializable()>
            Public MustInherit Class SmartSenseAdvancedComponent
                Inherits SmartSenseEntityOwnableComponent
                Implements IValidatable
                Implements ISmartSenseEntity

                <NonSerialized()>
                Private m_ManualChange As Boolean

                ''' <summary>
                ''' Shared by every instance and filled on the first query, so the timeout list is
                ''' built from the enum only once for all instances.
                ''' </summary>
                <NonSerialized()>
                Private Shared _ComponentTimeouts As List(Of PropertyEnumMember)
                ''' <summary>
                ''' Per-instance cache for OnQuerySmartSenseComponentPrecision; it is Nothing until
                ''' the first query.
                ''' </summary>
                <NonSerialized()>
                Protected m_ComponentPrecisions As List(Of PropertyEnumMember)


                Protected MustOverride Function GetDefaultNameToDisplay() As String

                ''' <summary>
                ''' Explicit implementation that gives the current Name value as the entity name.
                ''' </summary>
                Private ReadOnly Property EntityName As String Implements ISmartSenseEntity.Name
                    Get
                        Return Name.Value
                    End Get
                End Property

                <Browsable(False)>
                Public ReadOnly Property ValueManager As SmartSenseValueManager
                    Get
                        ' Nothing whenever there is no owning entity or the entity has no common
                        ' resource.
                        Return OwningEntity?.GetCommonResource()?.ValueManager
                    End Get
                End Property

                <Category("General"), DisplayName("Name")>
                Public Overrides ReadOnly Property Name As GenericProperty(Of String)
                    Get
                        Return MyBase.Name
                    End Get
                End Property

                <Category("General"), DisplayName("Description")>
                Public ReadOnly Property Description As GenericProperty(Of String)
                    Get
                        Return Properties("Description")
                    End Get
                End Property

                Protected Property ManualChange As Boolean
                    Get
                        Return m_ManualChange
                    End Get
                    Set(value As Boolean)
                        m_ManualChange = value
                    End Set
                End Property

#Region "Construction"

                Public Sub New()

                End Sub

                Public Sub New(name As String)
                    MyBase.New(name)
                End Sub

                Public Sub New(info As SerializationInfo, context As StreamingContext)
                    MyBase.New(info, context)
                End Sub

                Public Function GetCommonResource() As SmartSenseCommonResource Implements ISmartSenseEntity.GetCommonResource
                    Return OwningEntity?.GetCommonResource()
                End Function

#End Region

#Region "Component"

                Protected Overrides Sub InitializeProperties()
                    MyBase.InitializeProperties()
                    AddProperty(New GenericProperty(Of String)(Me, "Description"))
                End Sub

                ''' <summary>
                ''' Explicit IValidatable entry point that calls ValidateProperties, so both paths
                ''' run the same compilation check.
                ''' </summary>
                Private Sub Validate() Implements IValidatable.Validate
                    ValidateProperties()
                End Sub

                Public Overrides Sub ValidateProperties()

                    ' Compilation is requested only when a compilation manager is reachable and no
                    ' compilation is already in progress, so validation run inside a compile does
                    ' not start another one.
                    Dim cm As SmartSenseConfigurationCompilationManager = Me.ValueManager?.CommonResource?.ConfigurationCompilationManager

                    If cm IsNot Nothing Then
                        If Not SmartSenseConfigurationCompiler.CurrentlyWithinCompilationScope Then
                            cm.CompileConfigurationIfNeeded()
                        End If
                    End If

                    ' Base validation runs after any compilation just triggered.
                    MyBase.ValidateProperties()
                End Sub

                Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
                    If (Me.ManualChange) Then Return False
                    ' Unlike the enumeration holder, a change counts only when the root event
                    ' reports that its value changed.
                    If Not (e.RootEvent.ValueChanged) Then Return False
                    If Me.InDeserializationProcess Then Return False
                    Return True
                End Function

                ''' <summary>
                ''' Tells subclasses to skip attribute work while deserializing or while the
                ''' component is inside an update.
                ''' </summary>
                Protected Function ShouldHandleAttributes() As Boolean
                    If Me.InDeserializationProcess Then Return False
                    If Me.InUpdate Then Return False
                    Return True
                End Function

                Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)

                    If (Me.ShouldHandleChange(e)) Then
                        Try
                            ' Only a change of the root property Name is acted on. ManualChange is
                            ' set just for that case, so the default name written by
                            ' HandleNamePropertyChange is not handled again.
                            Select Case (e.RootEvent.Property Is Me.Name)
                                Case True
                                    Me.ManualChange = True
                                    Me.HandleNamePropertyChange()
                                Case False
                                    ' Do nothing
                            End Select
                        Finally
                            Me.ManualChange = False
                        End Try

                    End If

                    MyBase.OnPropertyChanged(e)
                End Sub

                Private Sub HandleNamePropertyChange()
                    ' Example: clearing the name of an edit component writes Custom Edit back,
                    ' while a non-empty name is left as typed.
                    If String.IsNullOrEmpty(Me.Name.Value) Then
                        ' The smart sense component display name is not supposed to be empty.
                        Me.Name.Value = GetDefaultNameToDisplay()
                    End If
                End Sub

                Protected Function OnQuerySmartSenseComponentTimeout() As List(Of PropertyEnumMember)
                    ' A copy is returned, so callers can change their list without changing the
                    ' shared cache.
                    If (_ComponentTimeouts IsNot Nothing) Then
                        Return New List(Of PropertyEnumMember)(_ComponentTimeouts)
                    End If

                    Dim result As New List(Of PropertyEnumMember)
                    ' Each enum member becomes a choice whose value is its numeric key and whose
                    ' text is its description.
                    For Each entry As KeyValuePair(Of Long, String) In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartSenseTimeout))
                        result.Add(New PropertyEnumMember(entry.Key, entry.Value))
                    Next

                    _ComponentTimeouts = New List(Of PropertyEnumMember)(result)
                    Return result
                End Function

                ''' <summary>
                ''' Overridable so subclasses can supply another precision list; the base version
                ''' caches per instance and hands out copies.
                ''' </summary>
                Protected Overridable Function OnQuerySmartSenseComponentPrecision() As List(Of PropertyEnumMember)

                    If (Me.m_ComponentPrecisions IsNot Nothing) Then
                        Return New List(Of PropertyEnumMember)(Me.m_ComponentPrecisions)
                    End If

                    Dim result As New List(Of PropertyEnumMember)

                    For Each entry As KeyValuePair(Of Long, String) In Tools.EnumTools.GetEnumMembersUsingDescription(GetType(SmartSensePrecision))
                        ' The member with key 7 is placed first, and the rest keep the order in
                        ' which they are returned.
                        Select Case entry.Key
                            Case 7
                                result.Insert(0, New PropertyEnumMember(entry.Key, entry.Value))
                            Case Else
                                result.Add(New PropertyEnumMember(entry.Key, entry.Value))
                        End Select
                    Next

                    Me.m_ComponentPrecisions = New List(Of PropertyEnumMember)(result)
                    Return result
                End Function

#End Region

            End Class

            ''' <summary>
            ''' Concrete edit component whose only special behaviour is the default name it restores
            ''' when its name is emptied.
            ''' </summary>
            <Serializable()>
            Public Class SmartSenseEditComponent
                Inherits SmartSenseAdvancedComponent

                Public Const DefaultComponentName As String = "Custom Edit"

                Public Sub New()

                End Sub

                Public Sub New(name As String)
                    MyBase.New(name)
                End Sub

                Public Sub New(info As SerializationInfo, context As StreamingContext)
                    MyBase.New(info, context)
                End Sub

                Protected Overrides Sub InitializeProperties()
                    MyBase.InitializeProperties()
                End Sub

                Protected Overrides Function GetDefaultNameToDisplay() As String
                    Return DefaultComponentName
                End Function

            End Class

            ''' <summary>
            ''' Concrete display component that matches the edit component except for its default
            ''' name.
            ''' </summary>
            <Serializable()>
            Public Class SmartSenseDisplayComponent
                Inherits SmartSenseAdvancedComponent

                Public Const DefaultComponentName As String = "Custom Display"

                Public Sub New()

                End Sub

                Public Sub New(name As String)
                    MyBase.New(name)
                End Sub

                Public Sub New(info As SerializationInfo, context As StreamingContext)
                    MyBase.New(info, context)
                End Sub

                Protected Overrides Sub InitializeProperties()
                    MyBase.InitializeProperties()
                End Sub

                Protected Overrides Function GetDefaultNameToDisplay() As String
                    Return DefaultComponentName
                End Function

            End Class
        End Namespace
    End Namespace
End Namespace
