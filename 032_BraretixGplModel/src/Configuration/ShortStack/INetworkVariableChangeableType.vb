Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Runtime

Namespace Configuration.ShortStack
  ''' <summary>
  ''' This interface shares its name with the NeuronChip interface but has different members. Here
  ''' Type holds the platform numeric kind, Format holds the device representation, and SetType sets
  ''' Type from the resource format. The included and excluded evaluator lists shape the SNVT
  ''' selection dialog.
  ''' </summary>
  Public Interface INetworkVariableChangeableType

    ''' <summary>
    ''' Represents the platform type
    ''' </summary>
    ''' <remarks>
    ''' NV always uses simple type. This property obly represents the format (unsigned, signed, float or double)
    ''' </remarks>
    Property Type As TypeFormatInfo

    ''' <summary>
    ''' Represents the represented format of the device
    ''' </summary>
    ''' <remarks>
    ''' Could be unscaled / scaled / engineering unit / character string format
    ''' </remarks>
    Property Format As TypeFormatInfo

    ''' <summary>
    ''' Set the type of the Configuration's Nv based on the resource format
    ''' </summary>
    Sub SetType()

    ''' <summary>
    ''' Gets the list of network variables
    ''' </summary>
    Function GetNetworkVariables() As INetworkVariable()

    ''' <summary>
    ''' Retrieves a list of custom type evaluators that can't be excluded in the SNVT selection dialog box
    ''' </summary>
    Function GetIncludedTypes() As List(Of IObjectMemberEvaluator)

    ''' <summary>
    ''' Retrieves a list of custom type evaluators that must be excluded in the SNVT selection dialog box
    ''' </summary>
    Function GetExcludedTypes() As List(Of IObjectMemberEvaluator)

  End Interface
End Namespace
