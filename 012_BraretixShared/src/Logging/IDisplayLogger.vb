' Declares a logger display that can be shown and can have its images changed.
Namespace Logging

    Public Interface IDisplayLogger

        Sub Show()

        Sub ChangeImages()

    End Interface
End Namespace
