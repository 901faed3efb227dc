' Provides the XML writer for write sections: it exposes ObjectToWrite typed as
' DefaultSmartSenseBLEWriteSection and accepts only that type, or a subclass of it, in CanWrite.
Imports Braretix.Gpl.Model.Configuration.Common.BLE

Namespace Model.Configuration.IP.SmartSense.Default
    Public Class DefaultSmartSenseBLEWriteSectionXmlWriter
        Inherits BLEProfileSectionXmlWriter

#Region " Construction "

        Public Sub New()

        End Sub

#End Region ' Construction

#Region " Public Properties "

        ''' <summary>
        ''' Shadows hides the base property only for callers that use this class's type; the value
        ''' itself is stored in MyBase.ObjectToWrite.
        ''' </summary>
        Public Shadows Property ObjectToWrite() As DefaultSmartSenseBLEWriteSection
            Get
                Return MyBase.ObjectToWrite
            End Get
            Set(ByVal value As DefaultSmartSenseBLEWriteSection)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(DefaultSmartSenseBLEWriteSection).IsAssignableFrom(objectType)
        End Function

#End Region ' Public Properties

    End Class
End Namespace
