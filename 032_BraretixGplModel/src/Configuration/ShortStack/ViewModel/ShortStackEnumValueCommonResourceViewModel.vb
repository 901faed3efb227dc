' Provides the view model for a ShortStackEnumValueCommonResource shown as a LON network-variable
' output. It mirrors the model's COV minimum send time and COV period, both in seconds with their
' units locked, and adds a read-only network name. InitializeViewProperties links the view
' properties to the model properties, and the ICovSubscribableObject members hand out those same
' view properties for COV handling.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack.ViewModel
    <ResourceBlockInfo(GetType(Shapes.Blocks.ShortStack.ShortStackNetworkVariableOutput))>
    Public Class ShortStackEnumValueCommonResourceViewModel
        Inherits ShortStackCommonResourceViewModel
        Implements ICovSubscribableObject

#Region "Properties"
        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                ' Returns Nothing instead of throwing when the property has not been registered
                ' yet; the public CovMinSendTime accessor would throw in that case.
                If Properties.Contains("CovMinSendTime") Then
                    Return (Properties("CovMinSendTime"))
                End If
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                If Properties.Contains("CovPeriod") Then
                    Return (Properties("CovPeriod"))
                End If
                Return Nothing
            End Get
        End Property

        <Category("LonWorks Properties")> _
        <DisplayName("COV min send time")> _
        <DefaultValue(0)> _
        <Range(0, 6553.5)> _
        Public ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Single)
            Get
                Return DirectCast(Properties("CovMinSendTime"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Category("LonWorks Properties")> _
        <DisplayName("COV max send time")> _
        <DefaultValue(300)> _
        <Range(0, 6553.5)> _
        Public ReadOnly Property CovPeriod As PropertyWithUnits(Of Single)
            Get
                Return DirectCast(Properties("CovPeriod"), PropertyWithUnits(Of Single))
            End Get
        End Property

        <Category("General")> _
        <DisplayName("Network name")> _
        <ComponentModel.ReadOnly(True), _
        BindableProperty(False)> _
        Public ReadOnly Property NetworkName As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("NetworkName"), GenericProperty(Of String))
            End Get
        End Property

#End Region
#Region "Public Interface"
        Public Sub New(value As ShortStackEnumValueCommonResource)
            MyBase.New(value)
        End Sub
#End Region
#Region "Overrides"
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            ' The constructor accepts only ShortStackEnumValueCommonResource, which this cast
            ' relies on.
            Dim model As ShortStackEnumValueCommonResource = CType(ModelResource, ShortStackEnumValueCommonResource)
            ' Each COV view property is created in seconds and linked to the matching model
            ' property.
            AddViewModelPropertyWithReference(model.CovMinSendTime, New PropertyWithUnits(Of Single)(Me, "CovMinSendTime", EngineeringUnits.seconds))
            AddViewModelPropertyWithReference(model.CovPeriod, New PropertyWithUnits(Of Single)(Me, "CovPeriod", EngineeringUnits.seconds))
            ' No model property backs the name, so its value comes from GetCommonVariableName when
            ' the view properties are set up.
            AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of String)(Me, "NetworkName", model.GetCommonVariableName()))
            ' Units are locked only after both properties exist, so they always stay in seconds.
            CovMinSendTime.FreezeUnits = True
            CovPeriod.FreezeUnits = True
        End Sub
#End Region
    End Class
End Namespace
