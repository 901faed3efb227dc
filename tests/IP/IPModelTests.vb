' Exercises IP configuration objects one at a time. Most tests write an object under a Config root
' of a fresh XmlDocument, then either inspect the nodes or read them back into a new object. Where
' a resource needs a project, the test sets an IP platform on a new Project and creates the
' resources through its resource manager. The EDE test calls the private row writer by reflection
' and then reads the file it wrote.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP

''' <summary>The IP family's model (033): generic extension byte order, the SmartVue scene file, light and multi-sensor objects, the LCD screen's favorites, the notification class's recipients read back, the ComSensor's object identifiers and the EDE export's schedule rows.</summary>
Public Class IPModelTests

    ''' <summary>
    ''' Wraps the given Register elements in a Module with a Registers element, so each test states
    ''' only the registers; an empty string gives a module with no registers.
    ''' </summary>
    Private Shared Function Extension(registers As String) As GenericExtensionInfo
        Dim doc As New XmlDocument()
        doc.LoadXml("<Module name=""Ext"" id=""1""><Registers>" & registers & "</Registers></Module>")
        Return New GenericExtensionInfo(doc.DocumentElement)
    End Function

    <Fact>
    Public Sub FirstMatchingRegisterSetsTheModbusByteOrdering()
        ' Big endian: a 32-bit register swaps bytes and words, a 16-bit one swaps bytes only.
        Dim info = Extension("<Register name=""a"" dataType=""Float"" Endianness=""0""/>" &
                             "<Register name=""b"" dataType=""Long"" Endianness=""1""/>" &
                             "<Register name=""c"" dataType=""Integer"" Endianness=""1""/>" &
                             "<Register name=""d"" dataType=""Long"" Endianness=""0""/>")

        ' a is a Float and is skipped for 32-bit integers, so b, the first Long, sets the order:
        ' its Endianness 1 gives both swaps, and d's 0 does not override it.
        Assert.Equal(ModbusPointByteOrdering.ByteSwap Or ModbusPointByteOrdering.WordSwap, IPGenericExtensionToModbusConfigurationHelper.GetModbusInt32ByteOrdering(info))
        ' For 16 bits, the first Integer register is c, and its Endianness 1 gives ByteSwap alone.
        Assert.Equal(ModbusPointByteOrdering.ByteSwap, IPGenericExtensionToModbusConfigurationHelper.GetModbusInt16ByteOrdering(info))
        ' With no registers to match, the ordering falls back to NoSwap.
        Assert.Equal(ModbusPointByteOrdering.NoSwap, IPGenericExtensionToModbusConfigurationHelper.GetModbusInt16ByteOrdering(Extension("")))
    End Sub

    <Fact>
    Public Sub EditSceneWritesItsPrecisionIncrementAndLimits()
        Dim manager As New IPSmartVueSceneManager()
        manager.ResetToDefault()
        ' ResetToDefault runs first so that RootScenes(0) exists to take the new scene.
        Dim scene = manager.CreateScene(SmartVueSceneType.NormalScene, SmartVueSceneFunction.EditWithUpAndDown, SmartVueSceneSection.MainRollingScenes)
        scene.Name.Value = "Setpoint"
        scene.Precision.Value = 1
        scene.Increment.Value = 5
        scene.EnableLowLimit.Value = True
        scene.IsLowLimitTypeStatic.Value = True
        scene.LowLimitValue.Value = 150
        manager.RootScenes(0).ChildrenScenes.Add(scene)

        Dim doc As New XmlDocument()
        doc.AppendChild(doc.CreateElement("Config"))
        manager.WriteToXmlNode(doc.DocumentElement)

        ' The XPath finds the scene by its name anywhere under Config, so it depends on Setpoint
        ' being the only scene with that name.
        Dim node = doc.SelectSingleNode("//Scene[@name='Setpoint']")
        Assert.Equal("1", node.Attributes("precision").Value)
        Assert.Equal("5", node.Attributes("increment").Value)
        Assert.Equal("150", node.Attributes("lowLimitValue").Value)
        ' The high limit was never enabled, so its attribute is left out entirely rather than
        ' written empty.
        Assert.Null(node.Attributes("highLimitValue"))
    End Sub

    <Fact>
    Public Sub OnOffLightOutputReadsItsActiveDefaultActionBackAsOne()
        Dim saved As New BacnetIPLightOutputResource(0)
        saved.OutputType.Value = LightAndSunblindOutputType.Light230V
        ' A DefaultAction of 1 on a 230 V light is written as the text Active.
        saved.DefaultAction.Value = 1
        Dim doc As New XmlDocument()
        doc.AppendChild(doc.CreateElement("Config"))
        Dim node = Braretix.Shared.Properties.ObjectXmlHelper.WriteToXmlNode(saved, doc.DocumentElement)
        Assert.Equal("Active", node.SelectSingleNode("Configuration/RelinquishDefault").InnerText)

        Dim read As New BacnetIPLightOutputResource(0)
        ' The read object gets the same output type before reading, so that both sides handle the
        ' Active text as the same kind of light output.
        read.OutputType.Value = LightAndSunblindOutputType.Light230V
        Braretix.Shared.Properties.ObjectXmlHelper.ReadFromXmlNode(read, node)
        ' Reading Active back gives 1.0, which closes the round trip from the number to the text
        ' and back.
        Assert.Equal(1.0F, read.DefaultAction.Value)
    End Sub

    <Fact>
    Public Sub MultiSensorObjectTurnedFromMotionToIlluminanceTakesLuxAndAnAnalogAlarm()
        Dim sensor As New BacnetIPMultiSensorObjectResource(0)
        sensor.InputType.Value = IPMultiSensorInputType.SensorMotion
        ' With a motion input the alarm is binary; changing to illuminance replaces both the unit
        ' and the alarm object.
        Assert.IsType(Of BacnetIPBInaryAlarm)(sensor.AlarmProperty.Value)

        sensor.InputType.Value = IPMultiSensorInputType.SensorIlluminance
        Assert.Equal(Braretix.Network.Data.Units.EngineeringUnits.Lux, sensor.ObjectUnit.Value)
        Assert.IsType(Of BacnetIPAnalogAlarm)(sensor.AlarmProperty.Value)
    End Sub

    <Fact>
    Public Sub LcdScreenIsWrittenWhileAFavoritesGroupHoldsAValue()
        Dim project As New Braretix.Gpl.Model.Project()
        project.SetDevicePlatform(New Braretix.Gpl.Model.Platforms.IP.IPPlatform(New Braretix.Network.Data.DynamicDevice(), Nothing))
        Dim resources = project.ResourceManager
        Dim group As New Braretix.Gpl.Model.Configuration.FavoriteGroup("Lights")
        resources.Favorites.Groups.Add(group)
        Dim lcd = CType(resources.CreateNextResource(GetType(IPLcdScreenResource)), IPLcdScreenResource)
        ' The favorite is added to the group after the LCD is created, and the group is already in
        ' the resource manager's Favorites, so the LCD's write picks up state it does not own.
        group.Favorites.Add(New Braretix.Gpl.Model.Configuration.Favorite(CType(resources.CreateNextResource(GetType(BacnetIPAnalogValueResource)), Braretix.Gpl.Model.Configuration.AdvancedConfigurableResource)))

        Dim doc As New XmlDocument()
        doc.AppendChild(doc.CreateElement("Config"))
        Braretix.Shared.Properties.ObjectXmlHelper.WriteToXmlNode(lcd, doc.DocumentElement)
        Assert.Equal("Lights", doc.SelectSingleNode("//Favorites/Group/Name").InnerText)
    End Sub

    <Fact>
    Public Sub NotificationClassReadsItsRecipientsDaysTimesAndTransitionsBack()
        Dim saved As New BacnetIPNotificationClassResource(0)
        Dim email As New BacnetIPEmailRecipient("Service")
        Dim destination As New BacnetIPNotificationRecipient("Desk")
        ' The loop variable is typed As Object, so the same member names are set on both recipient
        ' types through late binding.
        For Each recipient As Object In {email, destination}
            recipient.DayOfWeek.Value.Sunday.Value = False
            recipient.StartTime.Value = "8:30"
            recipient.EndTime.Value = "17:45"
            recipient.TransitionEnable.Value.ToFault.Value = False
        Next
        ' Only the plain recipient is given a NotificationType; the email recipient has none set.
        destination.NotificationType.Value = BacnetIPNotificationType.Confirmed
        saved.EmailRecipients.Value.Add(email)
        saved.Recipients.Value.Add(destination)
        Dim doc As New XmlDocument()
        doc.AppendChild(doc.CreateElement("Config"))
        Dim node = Braretix.Shared.Properties.ObjectXmlHelper.WriteToXmlNode(saved, doc.DocumentElement)

        Dim read As New BacnetIPNotificationClassResource(0)
        Braretix.Shared.Properties.ObjectXmlHelper.ReadFromXmlNode(read, node)
        ' Single also asserts that each list came back with exactly one recipient.
        For Each recipient As Object In {read.EmailRecipients.Value.Single(), read.Recipients.Value.Single()}
            ' Sunday was cleared and Monday was left untouched, so the expected pair is False,
            ' True.
            Assert.Equal({False, True}, {CBool(recipient.DayOfWeek.Value.Sunday.Value), CBool(recipient.DayOfWeek.Value.Monday.Value)})
            Assert.Equal({"8:30", "17:45"}, {CStr(recipient.StartTime.Value), CStr(recipient.EndTime.Value)})
            ' Only ToFault was cleared, and ToOffNormal and ToNormal read back True, so untouched
            ' flags survive the round trip too.
            Assert.Equal({True, False, True}, {CBool(recipient.TransitionEnable.Value.ToOffNormal.Value), CBool(recipient.TransitionEnable.Value.ToFault.Value), CBool(recipient.TransitionEnable.Value.ToNormal.Value)})
        Next
        Assert.Equal(BacnetIPNotificationType.Confirmed, read.Recipients.Value.Single().NotificationType.Value)
    End Sub

    <Fact>
    Public Sub ComSensorGivesItsTemperatureAndMotionObjectsTheirOwnIdentifiers()
        Dim project As New Braretix.Gpl.Model.Project()
        project.SetDevicePlatform(New Braretix.Gpl.Model.Platforms.IP.IPPlatform(New Braretix.Network.Data.DynamicDevice(), Nothing))
        Dim comSensor = CType(project.ResourceManager.CreateNextResource(GetType(IPSmartVueModuleResource)), IPSmartVueModuleResource)
        comSensor.ModelType.Value = SmartVueModelType.ECSmartVueM

        For Each inputType In {SmartVueInputType.SpaceTemp, SmartVueInputType.Motion}
            ' For each input type, the input resource's identifier and the module's own
            ' GetObjectIdentifier must agree on object type and instance; the enum is cast to
            ' Integer so the two pairs compare as plain arrays.
            Dim identifier = comSensor.GetInputResource(inputType, False).GetObjectIdentifier()
            Assert.Equal({CInt(identifier.ObjectType), identifier.InstanceId}, {CInt(comSensor.GetObjectIdentifier(inputType).ObjectType), comSensor.GetObjectIdentifier(inputType).InstanceId})
        Next
    End Sub

    <Fact>
    Public Sub EdeExportGivesAScheduleTheStateTextsOfItsOwnBlock()
        Dim project As New Braretix.Gpl.Model.Project()
        project.SetDevicePlatform(New Braretix.Gpl.Model.Platforms.IP.IPPlatform(New Braretix.Network.Data.DynamicDevice(), Nothing))
        Dim sheet As New Braretix.Gpl.Model.DrawingDocument("Main")
        project.Documents.Add(sheet)
        Dim schedule As New Braretix.Gpl.Model.Shapes.Blocks.IP.BacnetIPSchedule()
        ' The calendar is added first and has the same index as the schedule, so the schedule's
        ' row has to be told apart by its object type.
        sheet.Shapes.Add(New Braretix.Gpl.Model.Shapes.Blocks.IP.BacnetIPCalendar()) ' of the same index as the schedule
        sheet.Shapes.Add(schedule)
        schedule.CurrentStateOutput.Format = New Braretix.Gpl.Model.Shapes.Blocks.BooleanFormat("Occupied", "Unoccupied")

        Using folder As New TempFolder()
            Dim export As New Braretix.Gpl.Model.Platforms.IP.EdeExport(project, Path.Combine(folder.Path, "Plant_ede.csv")) With {.ControllerName = "Plant", .ProjectName = "Plant"}
            ' The rows, as Export has them written to the EDE file.
            GetType(Braretix.Gpl.Model.Platforms.IP.EdeExport).GetMethod("WriteEdeData", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(export, {New Text.StringBuilder()})

            ' The columns: object-type is the 4th, state-text-reference the 14th.
            Dim scheduleRow = File.ReadAllLines(export.EdeFilePath).Select(Function(l) l.Split({export.ListSeperator}, StringSplitOptions.None)).Single(Function(c) c.Length > 13 AndAlso c(3) = "17")
            ' Column 14 is an index into StateTexts, and the entry it points to must hold the
            ' schedule's own Occupied and Unoccupied texts.
            Assert.Equal({"Occupied", "Unoccupied"}, export.StateTexts(CInt(scheduleRow(13))))
        End Using
    End Sub

End Class
