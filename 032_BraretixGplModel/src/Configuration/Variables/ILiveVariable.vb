Imports Braretix.Shared.Properties

Namespace Configuration.Variables
  ''' <summary>
  ''' Pass Interface between live variable components of the configuration and the app-model (Debug...)
  ''' </summary>
  Public Interface ILiveVariable
    Inherits ISubscribable

    ''' <summary>
    ''' Gets the current status of the variable
    ''' </summary>
    ReadOnly Property [ReadOnly] As Boolean

    ''' <summary>
    ''' The target platform is passed on each call rather than stored on the variable.
    ''' </summary>
    Sub WriteValueToDevice(platform As Platforms.Platform)

  End Interface

End Namespace
