Imports Braretix.Gpl.Model.Platforms

Namespace Shapes

  ''' <summary>
  ''' Base of the attributes that tie a shape class to the platforms able to run it. The platform
  ''' asks each attribute of a shape (IsShapeSupported) and lets each one validate the shape before
  ''' a build (VerifyRequirementsForShape).
  ''' </summary>
  <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True, Inherited:=False)>
  Public MustInherit Class PlatformRequirementAttribute
    Inherits Attribute

    ''' <summary>
    ''' Returns True when the platform meets this requirement.
    ''' </summary>
    Public MustOverride Function IsSupported(ByVal platform As Platform) As Boolean

    ''' <summary>
    ''' Throws a PlatformException when the platform does not meet this requirement for the shape.
    ''' </summary>
    Public Overridable Sub Validate(ByVal platform As Platform, ByVal shape As Shape)
      If Not IsSupported(platform) Then
        Throw New PlatformException(String.Format(My.Resources.Model_Strings.Platform_VerifyRequirementsForShape_ShapeNotSupported, shape.Name))
      End If
    End Sub

  End Class

  ''' <summary>
  ''' One named requirement ("Lon", "Bacnet", "Template:HardwareInput"...), optionally with the
  ''' minimum device version that must be met ("3.20").
  ''' </summary>
  <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True, Inherited:=False)>
  Public Class SinglePlatformRequirementAttribute
    Inherits PlatformRequirementAttribute

    Private m_RequirementName As String
    Private m_MinimumVersion As Version
    Private m_MinimumVersionSpecified As Boolean

    Public ReadOnly Property RequirementName As String
      Get
        Return m_RequirementName
      End Get
    End Property

    Public ReadOnly Property MinimumVersion As Version
      Get
        Return m_MinimumVersion
      End Get
    End Property

    Public ReadOnly Property MinimumVersionSpecified As Boolean
      Get
        Return m_MinimumVersionSpecified
      End Get
    End Property

    Public Sub New(ByVal requirementName As String)
      Me.New(requirementName, String.Empty)
    End Sub

    Public Sub New(ByVal requirementName As String, ByVal minimumVersion As String)
      m_RequirementName = requirementName
      m_MinimumVersionSpecified = Not String.IsNullOrEmpty(minimumVersion)
      m_MinimumVersion = If(m_MinimumVersionSpecified, New Version(minimumVersion), New Version(0, 0))
    End Sub

    Public Overrides Function IsSupported(ByVal platform As Platform) As Boolean
      Return platform.SupportsRequirement(m_RequirementName) AndAlso IsVersionSupported(platform)
    End Function

    Private Function IsVersionSupported(ByVal platform As Platform) As Boolean
      If Not m_MinimumVersionSpecified Then Return True
      Dim deviceVersion As Version = platform.DeviceVersion
      Return deviceVersion Is Nothing OrElse deviceVersion >= m_MinimumVersion
    End Function

    Public Overrides Sub Validate(ByVal platform As Platform, ByVal shape As Shape)
      If Not platform.SupportsRequirement(m_RequirementName) Then
        Throw New PlatformException(String.Format(My.Resources.Model_Strings.Platform_VerifyRequirementsForShape_ShapeNotSupported, shape.Name))
      ElseIf Not IsVersionSupported(platform) Then
        Throw New PlatformException(String.Format(My.Resources.Model_Strings.Platform_VerifyRequirementsForShape_VersionNotSupported, shape.Name, m_MinimumVersion))
      End If
    End Sub

  End Class

  ''' <summary>
  ''' A group of requirements, each written "Name" or "Name;Version", met when all of them (And) or
  ''' any of them (Or) are met.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True, Inherited:=False)>
  Public Class GroupPlatformRequirementAttribute
    Inherits PlatformRequirementAttribute

    Private m_GroupType As PlatformRequirementGroupType
    Private m_Requirements As New List(Of PlatformRequirementAttribute)

    Public ReadOnly Property GroupType As PlatformRequirementGroupType
      Get
        Return m_GroupType
      End Get
    End Property

    Public ReadOnly Property Requirements As List(Of PlatformRequirementAttribute)
      Get
        Return m_Requirements
      End Get
    End Property

    Public Sub New(ByVal groupType As PlatformRequirementGroupType, ByVal ParamArray requirements As String())
      m_GroupType = groupType
      For Each requirement As String In requirements
        Dim parts As String() = requirement.Split(";"c)
        m_Requirements.Add(New SinglePlatformRequirementAttribute(parts(0), If(parts.Length > 1, parts(1), String.Empty)))
      Next
    End Sub

    Public Overrides Function IsSupported(ByVal platform As Platform) As Boolean
      If m_GroupType = PlatformRequirementGroupType.And Then
        Return m_Requirements.All(Function(requirement) requirement.IsSupported(platform))
      Else
        Return m_Requirements.Any(Function(requirement) requirement.IsSupported(platform))
      End If
    End Function

  End Class

End Namespace
