' Supplies the scheduler's UI colors, each taken from a customizable override when one is
' registered and otherwise from a built-in default. Every accessor asks
' CustomizablePropertyManager about this Color type under a property name equal to the accessor's
' own name. An override can therefore be installed per name without changing this class.
Imports Braretix.Shared.Runtime

Namespace Tool
Public NotInheritable Class Color

    ''' <summary>
    ''' Default colors are stored as packed ARGB values for Color.FromArgb, and several accessors
    ''' fall back to them.
    ''' </summary>
    Public Const BackColorIndex As Long = -4137985
    Public Const BorderColorIndex As Long = -10646583
    Public Const SpliterColorIndex As Long = -5192482
    Public Const NonWorkingTimeSlotColorIndex As Long = -1643020

    Public Const AppointmentColorIndex As Long = -4205846
    Public Const AppointmentOnErrorColorIndex As Long = -65536

    ''' <summary>
    ''' Overrides are read and cast to System.Drawing.Color, so a registered value of another type
    ''' makes the cast throw. The same holds for every accessor below.
    ''' </summary>
    Public Shared Function SpliterColor() As System.Drawing.Color

        If CustomizablePropertyManager.Exists(GetType(Color), "SpliterColor") Then
            Return CType(CustomizablePropertyManager.GetPropertyValue(GetType(Color), "SpliterColor"), System.Drawing.Color)
        End If

        Return System.Drawing.Color.FromArgb(SpliterColorIndex)
    End Function

    Public Shared Function BackColor() As System.Drawing.Color

        If CustomizablePropertyManager.Exists(GetType(Color), "BackColor") Then
            Return CType(CustomizablePropertyManager.GetPropertyValue(GetType(Color), "BackColor"), System.Drawing.Color)
        End If

        Return System.Drawing.Color.FromArgb(BackColorIndex)
    End Function

    Public Shared Function BorderColor() As System.Drawing.Color

        If CustomizablePropertyManager.Exists(GetType(Color), "BorderColor") Then
            Return CType(CustomizablePropertyManager.GetPropertyValue(GetType(Color), "BorderColor"), System.Drawing.Color)
        End If

        Return System.Drawing.Color.FromArgb(BorderColorIndex)
    End Function

    ''' <summary>
    ''' This accessor has its own override name but shares the splitter default, so both look the
    ''' same until one of them is customized.
    ''' </summary>
    Public Shared Function SplitContainerBackColor() As System.Drawing.Color

        If CustomizablePropertyManager.Exists(GetType(Color), "SplitContainerBackColor") Then
            Return CType(CustomizablePropertyManager.GetPropertyValue(GetType(Color), "SplitContainerBackColor"), System.Drawing.Color)
        End If

        Return System.Drawing.Color.FromArgb(SpliterColorIndex)
    End Function

    ''' <summary>
    ''' The non-working slot background and its border are looked up under separate names, so each
    ''' can be overridden alone.
    ''' </summary>
    Public Shared Function NonWorkingTimeSlotBackColor() As System.Drawing.Color

        If CustomizablePropertyManager.Exists(GetType(Color), "NonWorkingTimeSlotBackColor") Then
            Return CType(CustomizablePropertyManager.GetPropertyValue(GetType(Color), "NonWorkingTimeSlotBackColor"), System.Drawing.Color)
        End If

        Return System.Drawing.Color.FromArgb(NonWorkingTimeSlotColorIndex)
    End Function

    Public Shared Function AppointmentColor() As System.Drawing.Color

        If CustomizablePropertyManager.Exists(GetType(Color), "AppointmentColor") Then
            Return CType(CustomizablePropertyManager.GetPropertyValue(GetType(Color), "AppointmentColor"), System.Drawing.Color)
        End If

        Return System.Drawing.Color.FromArgb(AppointmentColorIndex)
    End Function

    ''' <summary>
    ''' Error appointments have their own override name and default, apart from ordinary
    ''' appointments.
    ''' </summary>
    Public Shared Function AppointmentErrorColor() As System.Drawing.Color

        If CustomizablePropertyManager.Exists(GetType(Color), "AppointmentErrorColor") Then
            Return CType(CustomizablePropertyManager.GetPropertyValue(GetType(Color), "AppointmentErrorColor"), System.Drawing.Color)
        End If

        Return System.Drawing.Color.FromArgb(AppointmentOnErrorColorIndex)
    End Function

    Public Shared Function NonWorkingTimeSlotBorderColor() As System.Drawing.Color

        If CustomizablePropertyManager.Exists(GetType(Color), "NonWorkingTimeSlotBorderColor") Then
            Return CType(CustomizablePropertyManager.GetPropertyValue(GetType(Color), "NonWorkingTimeSlotBorderColor"), System.Drawing.Color)
        End If

        ' This default and the one in ValidItemBackColor are given as alpha, red, green and blue
        ' components rather than as a packed constant, and alpha 255 makes them fully opaque.
        Return System.Drawing.Color.FromArgb(255, 213, 226, 241)
    End Function

    Public Shared Function ValidItemBackColor() As System.Drawing.Color

        If CustomizablePropertyManager.Exists(GetType(Color), "ValidItemBackColor") Then
            Return CType(CustomizablePropertyManager.GetPropertyValue(GetType(Color), "ValidItemBackColor"), System.Drawing.Color)
        End If

        Return System.Drawing.Color.FromArgb(255, 230, 237, 243)
    End Function

End Class
End Namespace
