Imports System.ComponentModel
Imports System.Drawing

Namespace Shapes.Blocks
''' <summary>
''' A block that can be collapsed and have only one port visible instead of all ports.
''' </summary>
<Serializable()> _
Public MustInherit Class CollapsibleBlock
   Inherits Block
   Implements ICollapsibleBlock

   '*******************************************************************************************
   ' Properties (Public)
   '*******************************************************************************************
#Region "Properties"
   ''' <summary>
   ''' Gets or sets a value indicating whether the block is collpased, showing only one port instead of all of them
   ''' </summary>
   <DCDescription("Specifies whether the block should be displayed in a minimal view where only one port is visible.")> _
   <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.DefaultValue(False)> _
   <DCCategory("General_CategoryAttribute_Layout")> _
   Public Property Collapsed() As Boolean Implements ICollapsibleBlock.Collapsed
      Get
         Return m_CollapseHelper.Collapsed
      End Get
      Set(ByVal value As Boolean)
         m_CollapseHelper.Collapsed = value
      End Set
   End Property

   ''' <summary>
   ''' Hidden from the property grid, which shows only the Collapsed value itself.
   ''' </summary>
   <Browsable(False)> _
   Public ReadOnly Property CollapsedProperty() As BooleanProperty Implements ICollapsibleBlock.CollapsedProperty
      Get
         Return m_CollapseHelper.CollapsedProperty
      End Get
   End Property
#End Region

   '*******************************************************************************************
   ' Constructor(s)
   '*******************************************************************************************
#Region "Constructor(s)"
   ''' <summary>
   ''' Default constructor for the CollapsibleBlock class
   ''' </summary>
   Protected Sub New()
      MyBase.New()

      ' Initiate a new Boolean property for the shape
      Properties.Add(New BooleanProperty("Collapsed", False))
      ' The helper is created after the "Collapsed" property has been added to Properties.
      m_CollapseHelper = New CollapsibleBlockHelper(Me)
   End Sub

   ''' <summary>
   ''' Serialization constructor for the CollapsibleBlock class
   ''' </summary>
   Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)

      ' Initiate a new Boolean property for the shape 
      Properties.Add(New BooleanProperty("Collapsed", False))
      m_CollapseHelper = New CollapsibleBlockHelper(Me)
   End Sub
#End Region

   '*******************************************************************************************
   ' Methods (Public)
   '*******************************************************************************************
#Region "Methods (Public)"
   ''' <summary>
   ''' Determine whether the block can be collapsed
   ''' </summary>
   Public Overridable Function CanCollapse() As Boolean Implements ICollapsibleBlock.CanCollapse
      Return m_CollapseHelper.CanCollapse()
   End Function

   ''' <summary>
   ''' Retrieve the input or output port which will be displayed when the block is collapsed
   ''' </summary>
   Public Overridable Function GetCollapsedPort() As IPort Implements ICollapsibleBlock.GetCollapsedPort
      Return m_CollapseHelper.GetCollapsedPort()
   End Function

   ''' <summary>
   ''' Retrieve the text which will be displayed on the port when the block is collapsed.
   ''' </summary>
   Public Overridable Function GetCollapsedPortText() As String Implements ICollapsibleBlock.GetCollapsedPortText
      Return m_CollapseHelper.GetCollapsedPortText()
   End Function
#End Region

   '*******************************************************************************************
   ' Methods (Overrides)
   '*******************************************************************************************
#Region "Methods (Overriding)"
   ''' <summary>
   ''' The bounding rectangle
   ''' </summary>
   Public Overrides Property Bounds() As System.Drawing.Rectangle
      Get
         ' While collapsed, the block reports a 12-pixel-high rectangle at the same location and
         ' width. The expanded height stays in the base bounds.
         If Collapsed Then
            Return New Rectangle(Location, New Size(Width, 12))
         Else
            Return MyBase.Bounds
         End If
      End Get
      Set(ByVal value As System.Drawing.Rectangle)
         ' A height of 12 or less keeps the stored height, so the 12-pixel collapsed bounds never
         ' overwrite the expanded height. For example, setting a height of 12 while the stored
         ' height is 60 keeps 60.
         MyBase.Bounds = New Rectangle(value.Location, New Size(value.Width, If(value.Height > 12, value.Height, MyBase.Bounds.Height)))
      End Set
   End Property
#End Region

   ''' <summary>
   ''' This field is not serialized, so every constructor, including the serialization one, must
   ''' create the helper. Without it, Collapsed and the other members would fail with a null
   ''' reference.
   ''' </summary>
   <NonSerialized()> Private m_CollapseHelper As CollapsibleBlockHelper

End Class
End Namespace
