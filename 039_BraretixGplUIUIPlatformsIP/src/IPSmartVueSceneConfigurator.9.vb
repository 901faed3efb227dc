#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Common.ScenePoints
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.Scene
Imports Braretix.Gpl.UI.UIPlatforms.IP.Configuration.Scene
Imports Braretix.Gpl.UI.UIPlatforms.IP.Configuration.Scene.ScenePointFilters
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Types
Imports Braretix.Shared.Win.Utils

#End Region

#Region "IPSmartVueSceneConfigurator (partial class implementing met customization)"

Partial Public Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

#Region "NodeImage (enumerator)"

    ''' <summary>
    ''' Each member has an explicit value, so reordering the members does not renumber them.
    ''' </summary>
    Private Enum NodeImage
        Scene = 0
        SubMenu = 1
        Register = 2
        Enumeration = 3
        MainRolling = 4
        QuikEdit = 5
        Menu = 6
        AdvancedMenu = 7
        Condition = 8
        [Error] = 9
        Temperature = 10
        Dew = 11
        Co2 = 12
        Motion = 13
    End Enum

#End Region

#Region "Binding management (helpers)"

    ''' <summary>
    ''' Removes the register binding info from either the resource's root objects or the config's root objects of classic 'Register' or 'Enumeration' representation.
    ''' </summary>
    ''' <param name="bindingInfo"></param>
    Private Sub RemoveRegisterBindingInfo(bindingInfo As SmartVueBindingInfo)
        ' Nothing is removed when the binding or its register is Nothing, or when the register
        ' is in neither the Resource nor the Config section.
        If bindingInfo IsNot Nothing AndAlso bindingInfo.Register.Value IsNot Nothing Then
            If bindingInfo.Register.Value.Section = SmartVueRegisterSection.StandardRegisters Then
                'binding info to a register in the dynamic list of registers
                Resource.RegisterBindings.Remove(bindingInfo)
            ElseIf bindingInfo.Register.Value.Section = SmartVueRegisterSection.SharedRegisters Then
                'binding info to a register in the dymanic list of configuration objects
                Resource.Config.RegisterBindings.Remove(bindingInfo)
            End If
        End If
    End Sub

#End Region

#Region "Sort mechanism (specific)"

    ''' <summary>
    ''' Alphabetically sort the Bacnet objects menus lists.
    ''' </summary>
    ''' <param name="customEnumItem1"></param>
    ''' <param name="customEnumItem2"></param>
    ''' <returns></returns>
    Private Function SortBacnetObjects(customEnumItem1 As CustomEnumItem, customEnumItem2 As CustomEnumItem) As Integer
        ' The comparison ignores case and uses the invariant culture. Names that differ only
        ' in case compare equal, so their relative order after a sort is not fixed.
        Return String.Compare(customEnumItem1.MemberName, customEnumItem2.MemberName, StringComparison.InvariantCultureIgnoreCase)
    End Function

#End Region

End Class

#End Region
