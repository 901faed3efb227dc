' Checks that an enumeration's list of linked registers follows each register's EnumerationValue.
' A register added to the manager with no value is neither listed nor written with an enum
' attribute, and it is listed once its value is set.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common

''' <summary>A SmartVue enumeration (032) lists the registers linked to it.</summary>
Public Class SmartVueEnumerationTests

    <Fact>
    Public Sub ListingTheLinkedRegistersLinksNoRegister()
        Dim manager As New BacnetSmartVueSceneManager()
        Dim modes As New SmartVueEnumeration()
        modes.Members.AddRange({"Off", "Day", "Night"})
        manager.Enumerations.Add(modes)
        Dim register As New SmartVueEnumRegister() With {.Section = SmartVueRegisterSection.StandardRegisters}
        register.Name.Value = "Mode"
        manager.AddRegister(register)

        Assert.DoesNotContain("Mode", modes.GetRegisterNamesLinkedToEnumeration())
        Dim saved As New Text.StringBuilder()
        ' Fragment conformance lets the single register element be written without a document
        ' root.
        Using writer = XmlWriter.Create(saved, New XmlWriterSettings() With {.ConformanceLevel = ConformanceLevel.Fragment})
            register.WriteXml(writer)
        End Using
        Assert.DoesNotContain("enum=", saved.ToString())

        ' Setting the register's value is all that links it; the manager's register list stays the
        ' same.
        register.EnumerationValue.Value = modes
        Assert.Contains("Mode", modes.GetRegisterNamesLinkedToEnumeration())
    End Sub

End Class
