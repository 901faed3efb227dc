Namespace Configuration.ShortStack.ViewModel
  ''' <summary>
  ''' Tagging Interface  
  ''' </summary>
  Public Interface ISpecialResourceFormatEdit

    ''' <summary>
    ''' Returns true if the edited member must be treated as S-VM-RES scalar
    ''' </summary>
    ''' <remarks>
    ''' This methods will determine if the edited object is treated as boolean always (enum) or can be switched to the stronger typed SNVT
    ''' with given generic type as UserObject. This must be determined have determined upon selecting.
    ''' 
    ''' In the normal case for PP types override only BooleanOnly with false
    ''' </remarks>
    ReadOnly Property IsBooleanOnly As Boolean

  End Interface
End Namespace
