Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.XmlTools
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Service.Type

Namespace Shapes.Blocks

    ''' <summary>
    ''' Represents a Global Constant.
    ''' </summary>
    <Serializable()> _
    <SinglePlatformRequirement("Lon")> _
    Public MustInherit Class GlobalConstant
        Inherits Block
        Implements ISelfResourceManageable
        Implements ILimitedResource

#Region " Private variables "
        ''' <summary>
        ''' Not serialized. The initializer runs again on deserialization, so every loaded constant
        ''' starts with resource management enabled.
        ''' </summary>
        <NonSerialized()> _
        Private m_ResourceManagementEnabled As Boolean = True
#End Region

#Region " Properties "
        ''' <summary>
        ''' Gets the category of this Block.
        ''' </summary>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                ' All subclasses report the Constant category unless they override it.
                Return BlockCategory.Constant
            End Get
        End Property

        ''' <summary>
        ''' Gets the <c>LimitedResourceProperty</c> associated with this object.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public MustOverride ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty

        ''' <summary>
        ''' Gets the resource index associated with this object.
        ''' </summary>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                ' The value lives in the subclass's IndexProperty. Each subclass must add that
                ' property in CreateProperties, or Index cannot be read or written.
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value indicating whether resource management is enabled or not.
        ''' </summary>
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_ResourceManagementEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets the type of the resource associated with this object.
        ''' </summary>
        Public MustOverride ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
#End Region

#Region " Constructor / Destructor "
        ''' <summary>
        ''' Creates a new instance of the GlobalConstant object.
        ''' </summary>
        Protected Sub New()
            ' Subclasses create their ports after this returns, in both their normal and
            ' deserialization constructors.
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Deserialization constructor.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

    End Class
End Namespace
