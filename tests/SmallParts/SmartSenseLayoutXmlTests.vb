' Writes SmartSense layouts to xml with ObjectXmlHelper and checks the result in two ways. First
' it reads the xml into a fresh layout and writes that layout again. Then it queries the xml for
' the components placed in the layout. A private TestLayout subclass gives a concrete layout over
' a component manager. In the component test one manager creates both the page and the stack, so
' their ids follow the order of creation.
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports Braretix.Shared.Properties

''' <summary>A SmartSense layout (018) written to xml by its own writers and read back through 012.</summary>
Public Class SmartSenseLayoutXmlTests

    ''' <summary>
    ''' A minimal subclass that only passes the component manager to the base constructor, giving
    ''' the tests a layout they can build.
    ''' </summary>
    Private Class TestLayout
        Inherits SmartSenseLayout

        Public Sub New(componentManager As SmartSenseLayoutComponentManager)
            MyBase.New(componentManager)
        End Sub
    End Class

    <Fact>
    Public Sub ALayoutWrittenToXmlIsReadBack()
        Dim layout As New TestLayout(New SmartSenseLayoutComponentManager())
        layout.Name.Value = "Main"
        layout.Parameters.Value.Width.Value = 240
        layout.Parameters.Value.Height.Value = 320
        Dim xml = ObjectXmlHelper.WriteToXml(layout)

        Dim readBack As New TestLayout(New SmartSenseLayoutComponentManager())
        ObjectXmlHelper.ReadFromXml(readBack, xml)

        Assert.Equal("Main", readBack.Name.Value)
        Assert.Equal(320, readBack.Parameters.Value.Height.Value)
        ' Writing the read-back layout must yield the identical text, so no property may be lost
        ' or altered by the round trip.
        Assert.Equal(xml, ObjectXmlHelper.WriteToXml(readBack))
    End Sub

    <Fact>
    Public Sub ComponentsAreWrittenWithTheirIdsAndExtents()
        Dim manager As New SmartSenseLayoutComponentManager()
        Dim layout As New TestLayout(manager)
        Dim page = CType(manager.CreateComponent(Of SmartSenseLayoutPage)(), SmartSenseLayoutPage)
        layout.ChildNodes.Add(page)
        Dim stack = CType(manager.CreateComponent(Of SmartSenseLayoutStackContainer)(), SmartSenseLayoutStackContainer)
        stack.RequestedWidth.Value = SmartSenseLayoutExtentHelper.FromPercent(50)
        page.ChildNodes.Add(stack)

        Dim document As New Xml.XmlDocument()
        document.LoadXml(ObjectXmlHelper.WriteToXml(layout))

        ' The path requires the stack inside the page's Components element. It also expects the
        ' ids in creation order: the page, created first, as 0 and the stack as 1.
        Dim stackNode = document.SelectSingleNode("/Layout/ChildNodesProp/Page[@Id='0']/Components/StackContainer[@Id='1']")
        Assert.NotNull(stackNode)
        Assert.Equal("50%", stackNode.SelectSingleNode("RequestedWidth").InnerText)
        ' Adding the stack under a page of the layout must make that layout reachable from the
        ' stack.
        Assert.Same(layout, stack.Layout)
    End Sub

End Class
