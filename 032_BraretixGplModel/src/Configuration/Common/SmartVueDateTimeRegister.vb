' A register whose type is always DateTime. It reads and writes only its name and section as XML,
' and at compile time it encodes the target resource's display format into the register
' parameters.
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.Common

    Public Class SmartVueDateTimeRegister
        Inherits SmartVueRegister

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Returns a new property on each read, always holding DateTime, so the type cannot be
        ''' changed through it.
        ''' </summary>
        Public Overrides ReadOnly Property Type As GenericProperty(Of SmartVueRegisterType)
            Get
                Return New GenericProperty(Of SmartVueRegisterType)(Me, "Type", SmartVueRegisterType.DateTime)
            End Get
        End Property
        Sub New(node As Xml.XmlNode, sceneManager As SmartVueSceneManager)
            MyBase.New()
            Name.Value = XmlTools.GetAttributeValue("name", node, String.Empty)
            ' Missing attributes fall back to an empty name and the standard register section.
            Section = XmlTools.GetAttributeValue("section", node, SmartVueRegisterSection.StandardRegisters)
        End Sub
        Overrides Sub WriteXml(writer As Xml.XmlWriter)

            writer.WriteStartElement("Register")
            writer.WriteAttributeString("type", Type.Value)
            writer.WriteAttributeString("name", Name.Value)
            writer.WriteAttributeString("section", Section)
            writer.WriteEndElement()
        End Sub

        ''' <summary>
        ''' The default value is always 0. For a time resource, the parameter is the resource's time
        ''' format. For a date resource, it is DayAndMonth or MonthAndDay according to the date
        ''' format. Otherwise it is the date-time format value itself.
        ''' </summary>
        Protected Overrides Sub InternalCompile(registerProperty As ISmartVueRegisterParameters, toResource As ISmartVueSceneConfigurationResource, output As SmartVueCompilationOutput)
            registerProperty.DefaultValue = 0
            Dim p As Integer
            If toResource.GetDateTimeFormat() = SmartVueDateTimeFormat.Time Then
                p = toResource.GetTimeFormat()
            ElseIf toResource.GetDateTimeFormat() = SmartVueDateTimeFormat.Date Then
                If (toResource.GetDateFormat() = SmartVueDateFormat.DayAndMonth) Then
                    p = SmartVueDateTimeFormat.DayAndMonth
                Else
                    p = SmartVueDateTimeFormat.MonthAndDay
                End If
            Else
                p = toResource.GetDateTimeFormat()
            End If
            registerProperty.Parameters = p

        End Sub
    End Class
End Namespace
