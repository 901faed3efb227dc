Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Specialized SmartSense schedule component XML writer.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SmartSenseScheduleComponentXmlWriter
        Inherits ComponentXmlWriter

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overloads Property ObjectToWrite() As SmartSenseScheduleComponent
            Get
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseScheduleComponent)
            End Get
            Set(ByVal value As SmartSenseScheduleComponent)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
            Return GetType(SmartSenseScheduleComponent).IsAssignableFrom(objectType)
        End Function

#End Region

#Region " ComponentXmlWriter Overrides "

        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
            ' The range list and access rights are only ever written out to configuration data if
            ' schedule functions are enabled. If we add additional schedule-enabled properties in the future,
            ' add them here so they are not serialized when functions are disabled.
            Const SCHEDULE_ENABLED As Boolean = True
            ' With SCHEDULE_ENABLED = True the comparison just tests the condition. The four
            ' schedule properties are skipped only while computing checksum data with the schedule
            ' disabled, so their values then cannot change the checksum.
            If SCHEDULE_ENABLED = (prop Is ObjectToWrite.ScheduleMode OrElse prop Is ObjectToWrite.Schedules OrElse prop Is ObjectToWrite.AccessReadOnly OrElse prop Is ObjectToWrite.AccessRight) AndAlso
            ObjectToWrite.IsComputingConfigurationCrcData AndAlso Not ObjectToWrite.Enabled.Value Then
                Return
            End If

            ' All properties outside checksum computation are written, even when the schedule is
            ' disabled.
            MyBase.WritePropertyToXmlNode(prop, node)
        End Sub

#End Region

    End Class
End Namespace
