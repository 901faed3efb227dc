Namespace Configuration.Common.ViewModel

    ''' <summary>
    ''' Interface partially implemented (S-VM-ENUM) : Communicated between view(view model) and model (full enumeration)   
    ''' </summary>
    Public Interface IEnumerationEditable


        ''' <summary>
        ''' Updates enumeration
        ''' </summary>
        Sub UpdateEnumeration()

        ''' <summary>
        ''' Returns the state of the enumeration
        ''' </summary>
        Function EnumerationMode() As EnumerationMode


        ''' <summary>
        ''' Returns true if the given property hosts a corresponding enumeration
        ''' </summary>
        ''' <param name="prop">Property to verify</param>
        ''' <returns>Whether the property hosts an enumeration</returns>
        Function IsEnumerationOnProperty(prop As Braretix.Shared.Properties.ObjectProperty) As Boolean

    End Interface


End Namespace
