' Property change event data that also records which custom image the change belongs to. Both
' constructors forward their property and value arguments unchanged to
' PropertyValueChangedEventArgs. The second also passes a source event, so a change can be tied to
' the event it came from.
Imports Braretix.Shared
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
'* ======================================================================= *'
'* ======================================================================= *'
Public Class SmartSenseCustomImagePropertyChangedEventArgs
    Inherits PropertyValueChangedEventArgs
    '* ====================================================================== *'

    Public ReadOnly Property CustomImage() As SmartSenseCustomImage
        '------------------------------------------------------------------ *'
        Get
            ' Holds the image given at construction. No member changes it afterwards.
            Return m_CustomImage
        End Get
    End Property 'CustomImage

    ''' <summary>
    ''' Builds event data for a standalone change, with no source event.
    ''' </summary>
    Public Sub New(ByVal customImage As SmartSenseCustomImage, ByVal prop As ObjectProperty, ByVal oldValue As Object, ByVal newValue As Object)
        MyBase.New(prop, oldValue, newValue)

        m_CustomImage = customImage
    End Sub 'New

    ''' <summary>
    ''' Chains from sourceEvent, letting the base keep the link to the event this change came from.
    ''' </summary>
    Public Sub New(ByVal customImage As SmartSenseCustomImage, ByVal prop As ObjectProperty, ByVal sourceEvent As PropertyValueChangedEventArgs, ByVal oldValue As Object, ByVal newValue As Object)
        MyBase.New(prop, sourceEvent, oldValue, newValue)

        m_CustomImage = customImage
    End Sub 'New

    ''' <summary>
    ''' Set only by the constructors.
    ''' </summary>
    Private m_CustomImage As SmartSenseCustomImage

End Class
'* ======================================================================= *'
'* ======================================================================= *'
End Namespace
