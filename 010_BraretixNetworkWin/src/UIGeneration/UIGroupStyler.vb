' Abstract base whose single method takes a builder, the container holding a property group's
' editors, and that group, and returns a styled control.
Imports Braretix.Shared.Properties

Namespace UIGeneration

    Public MustInherit Class UIGroupStyler

        ''' <summary>
        ''' The return type lets an override hand back a different control rather than the container
        ''' it received.
        ''' </summary>
        Public MustOverride Function StyleGroup( _
                                ByVal uiBuilder As DynamicUIBuilder, _
                                ByVal propertyEditorsContainer As System.Windows.Forms.Control, _
                                ByVal propGroup As PropertyGroup) As System.Windows.Forms.Control

    End Class

End Namespace
