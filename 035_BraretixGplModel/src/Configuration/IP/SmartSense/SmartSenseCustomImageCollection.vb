' Serializable collection of SmartSenseCustomImage objects. It adds a lookup by name on top of the
' base container collection.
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
    ''' Deserialization constructor that leaves all restoring to the base collection.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub 'New

    ''' <summary>
    ''' The image of the given name (the built-in images are looked up so), Nothing when none.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal name As String) As SmartSenseCustomImage
        Get
            ' Uses ordinal, case-sensitive String.Equals on Name.Value. When names repeat, the
            ' first match in collection order is returned. Nothing is returned when there is no
            ' match or the collection is empty.
            Return Me.FirstOrDefault(Function(image) String.Equals(image.Name.Value, name))
        End Get
    End Property

End Class 'SmartSenseCustomImageCollection
'* ======================================================================= *'
'* ======================================================================= *'
End Namespace
