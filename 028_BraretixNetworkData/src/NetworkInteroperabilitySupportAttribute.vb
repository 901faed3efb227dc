''' <summary>
''' Provides the ability to enforce the support of network interoperability.
''' </summary>
<AttributeUsage(AttributeTargets.Class)>
Public Class NetworkInteroperabilitySupportAttribute
    Inherits Attribute

    ''' <summary>
    ''' Fixed when the attribute is constructed; nothing in this class changes it afterwards.
    ''' </summary>
    Private m_NetworkInteroperabilitySupported As Boolean

    Public ReadOnly Property NetworkInteroperabilitySupported As Boolean
        Get
            Return m_NetworkInteroperabilitySupported
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of the <see cref="NetworkInteroperabilitySupportAttribute"/> class.
    ''' </summary>
    ''' <param name="networkInteroperabilitySupported"><c>True</c> if the object supports network interoperability,
    ''' <c>False</c> otherwise.</param>
    Public Sub New(networkInteroperabilitySupported As Boolean)
        ' Stores the flag as given; a class marked with False is still marked, so readers must
        ' check the value and not just whether the attribute is present.
        Me.m_NetworkInteroperabilitySupported = networkInteroperabilitySupported
    End Sub

End Class
