' Holds a list of shapes of one type, counts how many of them have been handed out, and keeps its
' own rectangle exposed through IGraphicBase. The constructor sets the owner once, and callers
' fill the shared Items list. DistributeCoupling then raises the count, capped at the number of
' items.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Graphics.Shapes

Namespace Edit.Links
	Public Class PartitionBase(Of T As Shape)
		Implements IGraphicBase

#Region " Attributes "

		'.........................................................................................................................
		Private m_Owner As Object
		Private m_Items As New List(Of T)
		Private m_DistributionNumber As Integer = 0
		Private m_Bounds As Rectangle
#End Region


#Region " Properties "
		Public Property Owner As Object
			Get
				Return m_Owner
			End Get
			Protected Set(ByVal value As Object)
				m_Owner = value
			End Set
		End Property


		Public ReadOnly Property Items As List(Of T)
			Get
				Return m_Items
			End Get
		End Property

		Public Property DistributionNumber As Integer
			Get
				Return m_DistributionNumber
			End Get
			Protected Set(ByVal value As Integer)
				m_DistributionNumber = value
			End Set
		End Property

		''' <summary>
		''' Adds value to the count but never past Items.Count, and returns the amount actually
		''' taken. For example, with 5 items, count 3 and value 4, the count becomes 5 and 2 is
		''' returned. A negative value lowers the count with no lower bound.
		''' </summary>
		Public Overridable Function DistributeCoupling(ByVal value As Integer) As Integer
			Dim previousNumber = DistributionNumber
			DistributionNumber = Math.Min(Items.Count, DistributionNumber + value)
			Return DistributionNumber - previousNumber
		End Function
#Region " IBoundsAware "

		Public Property Bounds As Rectangle Implements IGraphicBase.Bounds
			Get
				Return m_Bounds
			End Get
			Set(value As Rectangle)
				m_Bounds = value
			End Set
		End Property
		Public Property Height As Integer Implements IGraphicBase.Height
			Get
				Return Bounds.Height
			End Get
			Set(value As Integer)
				' Writes to the field directly because Bounds returns a copy of the Rectangle
				' structure, so changing a member through it would leave the stored rectangle
				' unchanged.
				m_Bounds.Height = value
			End Set
		End Property
		Public Property Left As Integer Implements IGraphicBase.Left
			Get
				Return m_Bounds.Left
			End Get
			Set(value As Integer)
				m_Bounds.X = value
			End Set
		End Property
		Public Property Right As Integer Implements IGraphicBase.Right
			Get
				Return m_Bounds.Right
			End Get
			Set(value As Integer)
				' Width is derived from the current Left: with Left 10, setting Right to 50 gives
				' Width 40. A later Left change moves Right too, so set Left first.
				m_Bounds.Width = value - Left
			End Set
		End Property
		Public Property Location As Point Implements IGraphicBase.Location
			Get
				Return m_Bounds.Location
			End Get
			Set(value As Point)
				m_Bounds.Location = value
			End Set
		End Property
		Public Property Size As Size Implements IGraphicBase.Size
			Get
				Return m_Bounds.Size
			End Get
			Set(value As Size)
				m_Bounds.Size = value
			End Set
		End Property
		Public Property Top As Integer Implements IGraphicBase.Top
			Get
				Return m_Bounds.Top
			End Get
			Set(value As Integer)
				m_Bounds.Y = value
			End Set
		End Property
		Public Property Bottom As Integer Implements IGraphicBase.Bottom
			Get
				Return m_Bounds.Bottom
			End Get
			Set(value As Integer)
				' Like Right, this keeps Top fixed and changes Height instead.
				m_Bounds.Height = value - Top
			End Set
		End Property
		Public Property Width As Integer Implements IGraphicBase.Width
			Get
				Return m_Bounds.Width
			End Get
			Set(value As Integer)
				m_Bounds.Width = value
			End Set
		End Property

#End Region ' IBoundsAware
#End Region

#Region " Constructors "
		Public Sub New(ByVal owner As Object)
			Me.Owner = owner
		End Sub
#End Region

	End Class


End Namespace
