' Adds MAC address and baud rate editing scenes to the general configuration menu for the BACnet
' platform, and builds a BACnet scene manager from XML.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.Bacnet
    Public Class BacnetSmartVueSceneManager
        Inherits SmartVueSceneManager

        Protected Overrides Sub CreatePlatformSpecificDefaultScenes()

            ' Looks among the children of the fourth root scene for the one named GEN CFG; if none
            ' exists, nothing is inserted.
            Dim configurationMenu As SmartVueScene = MyBase.RootScenes(3).ChildrenScenes.Find("Name.Value=""GEN CFG""")

            If (configurationMenu IsNot Nothing) Then
                Dim editMacAddressScene As SmartVueScene = MyBase.CreateScene(SmartVueSceneType.EditMacAddress, SmartVueSceneFunction.DisplayEditWithUpAndDown, SmartVueSceneSection.AdvancedMenuScenes)
                editMacAddressScene.Timeout.Value = 30

                configurationMenu.ChildrenScenes.Insert(0, editMacAddressScene)

                Dim editBaudRateScene As SmartVueScene = MyBase.CreateScene(SmartVueSceneType.EditBaudRate, SmartVueSceneFunction.SelectValueEnumeration, SmartVueSceneSection.AdvancedMenuScenes)
                editBaudRateScene.Timeout.Value = 30

                ' Position 4 is counted after the MAC address insert at 0, so the baud rate scene
                ' lands after the first three original entries.
                configurationMenu.ChildrenScenes.Insert(4, editBaudRateScene)
            End If

        End Sub

        Public Overloads Shared Function FromXml(ByVal xml As String) As SmartVueSceneManager
            Dim sceneManager As New BacnetSmartVueSceneManager

            ' Null or empty XML returns a fresh manager without parsing; malformed XML makes
            ' LoadXml throw.
            If (String.IsNullOrEmpty(xml)) Then
                Return sceneManager
            Else
                Dim doc As New XmlDocument
                doc.LoadXml(xml)

                Return SmartVueSceneManager.InternalFromXml(doc, sceneManager)
            End If
        End Function
    End Class
End Namespace
