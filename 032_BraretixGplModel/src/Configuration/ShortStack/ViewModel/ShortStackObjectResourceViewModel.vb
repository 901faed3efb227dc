' Abstract base for ShortStack object resource view models that exposes the LonWorks
' change-of-value send timing settings in the property grid. Both getters read typed entries from
' the shared Properties collection by name, and initialization adds nothing beyond the base setup.
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.ShortStack.ViewModel
    Public MustInherit Class ShortStackObjectResourceViewModel
        Inherits Configuration.ShortStack.ViewModel.ShortStackResourceViewModel

        <CategoryAttribute("LonWorks Properties")>
        <DisplayName("COV min send time")>
        <DefaultValue(0)>
        <Range(0, 6553.5)>
        Public ReadOnly Property CovMinSendTime As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovMinSendTime"), Network.Data.PropertyWithUnits(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' The maximum interval, default 300, is exposed under the name CovPeriod, and its getter
        ''' relies on the same name-based cast.
        ''' </summary>
        <CategoryAttribute("LonWorks Properties")>
        <DisplayName("COV max send time")>
        <DefaultValue(300)>
        <Range(0, 6553.5)>
        Public ReadOnly Property CovPeriod As Network.Data.PropertyWithUnits(Of Integer)
            Get
                Return CType(Properties("CovPeriod"), Network.Data.PropertyWithUnits(Of Integer))
            End Get
        End Property

        Public Sub New(ByVal owner As ShortStackObjectResource)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' Adds nothing of its own, so subclass overrides that call MyBase get only the base setup.
        ''' </summary>
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
        End Sub
    End Class
End Namespace
