''' <summary>
''' Etats des items arborescent
''' </summary>
<Flags()>
Friend Enum NodeStates
       ''' <summary>
       ''' Zero means no state is set; HasFlag(None) always returns True.
       ''' </summary>
       None = 0
	Expanded = 1
	Collapsed = 2
	Toggled = 4
       Leaf = 8
   End Enum
