Imports System.Runtime.Serialization
Imports Braretix.Shared
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
'* ======================================================================= *'
'* ======================================================================= *'
<Serializable()>
Public Class SmartSenseCustomImageCollection
    Inherits ObjectPropertyContainerCollection(Of SmartSenseCustomImage)
    '* ===================================================================== *'

    '* ===[ Constructor ]====================================================== *'
    Public Sub New()
        MyBase.New()

    End Sub 'New

    ''' <summary>
    ''' Deserialization constructor. It lets the Serializable collection be rebuilt from
    ''' SerializationInfo and only forwards to the base.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub 'New

End Class 'SmartSenseCustomImageCollection
'* ======================================================================= *'
'* ======================================================================= *'
End Namespace
