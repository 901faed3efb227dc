' Exception with a fixed message about running out of BLE room device images. It can be rebuilt
' from serialized data through the protected constructor.
Imports System.Runtime.Serialization
Imports Braretix.Shared

Namespace Configuration.IP.SmartSense
'* ======================================================================= *'
'* ======================================================================= *'
<Serializable()>
Public Class NoMoreSmartSenseCustomImageAvailableException
    Inherits ApplicationException
    '* ====================================================================== *'

    Public Sub New()
        ' Takes no arguments. Every instance built here carries this same message.
        MyBase.New("No more BLE Room Device image available.")
    End Sub 'New

    ''' <summary>
    ''' Deserialization constructor. It restores the message and the base exception state from the
    ''' SerializationInfo written when the exception was serialized.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub 'New

End Class
'* ======================================================================= *'
'* ======================================================================= *'

End Namespace
