Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Shapes.Blocks.ShortStack

  ''' <summary>
  ''' Base type for short-stack objects defined as constants
  ''' </summary>
  <Serializable, SinglePlatformRequirement("ShortStack")> _
  Public MustInherit Class ShortStackConstantObject
    Inherits CollapsibleBlock
    Implements ISelfResourceManageable, ILimitedResource

    ''' <summary>
    ''' Runtime switch only; it is kept out of the serialized block state.
    ''' </summary>
    <NonSerialized> _
    Private m_ResourceManagementEnabled As Boolean = True

    Public Sub New()

    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    <Browsable(False)> _
    Public MustOverride ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Constant
      End Get
    End Property

    ''' <summary>
    ''' Subclasses must add an "Index" LimitedResourceProperty in CreateProperties. Without it this
    ''' cast yields Nothing and every Index access fails.
    ''' </summary>
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return DirectCast(Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        Return CInt(IndexProperty.Value)
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    ''' <summary>
    ''' This is private, so the switch can only be reached through the ISelfResourceManageable
    ''' interface.
    ''' </summary>
    Private Property ISelfResourceManageable_ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

    ''' <summary>
    ''' Whether the current object value is controller specific.
    ''' Controller specific values are managed independently when synchronizing.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' !! CAREFUL!!
    ''' DO NOT assign default value to ControllerSpecific resource property here, since it would happen every time the block is loaded from a file... thus changing "non-default" settings
    ''' </para>
    ''' </remarks>
    <DCDescription("Whether the current object value is controller specific. Controller specific values are managed independently when synchronizing.")> _
    <DefaultValue(False)> _
    <Braretix.Shared.ComponentModel.DynamicBrowsable("CanDisplayControllerSpecific")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    Public Property ControllerSpecific As Boolean
      Get
        ' The index's resource must be a ShortStackObjectConstantResource or the cast throws. With
        ' no resource assigned, the block reads as not controller specific.
        Dim resource As Configuration.ShortStack.ShortStackObjectConstantResource = DirectCast(IndexProperty.Resource, Configuration.ShortStack.ShortStackObjectConstantResource)
        Return If(resource Is Nothing, False, resource.ControllerSpecific.Value)
      End Get
      Set(value As Boolean)
        Dim resource As Configuration.ShortStack.ShortStackObjectConstantResource = DirectCast(IndexProperty.Resource, Configuration.ShortStack.ShortStackObjectConstantResource)
        ' Without a resource the new value is dropped. With one, it is written and saved to the
        ' resource at once rather than kept on the block.
        If Not resource Is Nothing Then
          resource.ControllerSpecific.Value = value
          resource.ControllerSpecific.Save()
        End If
      End Set
    End Property

    ''' <summary>
    ''' The DynamicBrowsable attribute on ControllerSpecific names this function by string, so
    ''' renaming it requires updating that attribute too.
    ''' </summary>
    Protected Function CanDisplayControllerSpecific() As Boolean
      Return True
    End Function

  End Class

End Namespace
