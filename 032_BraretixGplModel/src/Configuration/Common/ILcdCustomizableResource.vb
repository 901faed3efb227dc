Namespace Configuration.Common
    Public Interface ILcdCustomizableResource

        ''' <summary>
        ''' ConfigHolder is read-only; assign a holder only through SetConfigHolder.
        ''' </summary>
        ReadOnly Property ConfigHolder As LcdScreenCustomizableConfigHolder

        ''' <summary>
        ''' Starts a change session on the customizable configuration.
        ''' </summary>
        Sub InitChanges()

        ''''<summary>
        ''' Create new instance of LcdScreenCustomizableConfigHolder
        ''' </summary>
        Sub SetConfigHolder(holder As LcdScreenCustomizableConfigHolder)

    End Interface
End Namespace
