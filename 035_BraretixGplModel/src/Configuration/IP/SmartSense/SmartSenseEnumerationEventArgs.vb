Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Event arguments carrying a <see cref="SmartSenseEnumeration"/>.
    ''' </summary>
    Public Class SmartSenseEnumerationEventArgs
        Inherits EventArgs

#Region "Constructors"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(enumeration As SmartSenseEnumeration)
            m_Enumeration = enumeration
        End Sub

#End Region

#Region "Fields"

        ''' <summary>
        ''' The <see cref="SmartSenseEnumeration"/>.
        ''' </summary>
        Private m_Enumeration As SmartSenseEnumeration

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the <see cref="SmartSenseEnumeration"/>.
        ''' </summary>
        Public ReadOnly Property Enumeration() As SmartSenseEnumeration
            Get
                ' When this is raised for a removal, the enumeration still points to its manager.
                ' The manager is cleared only after the EnumerationRemoved handlers return.
                Return m_Enumeration
            End Get
        End Property

#End Region

    End Class
End Namespace
