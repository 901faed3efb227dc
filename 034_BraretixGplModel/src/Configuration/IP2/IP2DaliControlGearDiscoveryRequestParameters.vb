' Holds the request body for starting a control-gear discovery: the target module id and the
' discovery type. Both are registered as generic properties of a component. They are serialized to
' JSON through the writer named in the class attribute. The discovery-type choices offered to a
' user come from an enum provider that leaves out the restore values.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Json

Namespace Configuration.IP2

  <ObjectJsonWriter(GetType(IP2DaliControlGearDiscoveryRequestParametersJsonWriter))>
  Public Class IP2DaliControlGearDiscoveryRequestParameters
    Inherits [Shared].Properties.Component

#Region "Properties"

    <Operational(False, PropertyOperationState.Enabled)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

#End Region

#Region "Properties"

    <ValueRepresentation(ValueRepresentation.Default)>
    <DisplayName("Module")>
    <Browsable(False)>
    Public ReadOnly Property ModuleId As GenericProperty(Of Integer)
      Get
        ' Works only after InitializeProperties has registered "ModuleId". The constructor depends
        ' on that.
        Return CType(Properties("ModuleId"), GenericProperty(Of Integer))
      End Get
    End Property

    <ValueRepresentation(ValueRepresentation.Default)>
    <DisplayName("Discover Type")>
    <DefaultValue(1)>
    <CustomEnumProvider("OnGetDiscoverType", False, True)>
    Public ReadOnly Property DiscoverType As GenericProperty(Of DaliDiscoverType)
      Get
        Return CType(Properties("DiscoverType"), GenericProperty(Of DaliDiscoverType))
      End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Save is called after setting the value, the same way Name is stored in InitializeProperties.
    ''' </summary>
    Public Sub New(moduleId As Integer)
      Me.ModuleId.Value = moduleId
      Me.ModuleId.Save()
    End Sub

#End Region

#Region "Initializations"

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      Me.Name.Value = "Discovery Parameters"
      Me.Name.Save()

      AddProperty(New GenericProperty(Of Integer)(Me, "ModuleId"))
      AddProperty(New GenericProperty(Of DaliDiscoverType)(Me, "DiscoverType"))
    End Sub

#End Region

#Region "Custum enum providers"

    ''' <summary>
    ''' Found by name through the CustomEnumProvider attribute on DiscoverType. It offers every
    ''' DaliDiscoverType except Restore and AbortRestore.
    ''' </summary>
    Protected Function OnGetDiscoverType(prop As ObjectProperty) As List(Of PropertyEnumMember)
      Dim list As New List(Of PropertyEnumMember)

      For Each val As DaliDiscoverType In [Enum].GetValues(GetType(IP2.DaliDiscoverType))
        If val <> DaliDiscoverType.Restore AndAlso
           val <> DaliDiscoverType.AbortRestore Then
          list.Add(New PropertyEnumMember(val))
        End If
      Next

      Return list
    End Function

#End Region

  End Class

End Namespace
