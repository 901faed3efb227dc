' Presents the high and low limit flags of an ExtendedBitFieldProperty as two Boolean view
' properties. They are bound to their bits when the view properties are initialized and looked up
' by name afterwards.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.BACnet.Model
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel
    ''' <summary>
    ''' Shows the high and low limit flags of an extended bit field as two check boxes.
    ''' </summary>
    Public Class BacnetLimitsPropertyViewModel
        Inherits ResourcePropertyViewModel
        ''' <summary>
        ''' Passes the base Name through unchanged; only the attribute differs.
        ''' </summary>
        <Operational(False, PropertyOperationState.View)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property
        <DisplayName("High limit")>
        Public ReadOnly Property HighLimit As GenericProperty(Of Boolean)
            Get
                ' Must match the name that NameOf(HighLimit) gives in InitializeViewProperties;
                ' LowLimit follows the same rule.
                Return Properties("HighLimit")
            End Get
        End Property
        <DisplayName("Low limit")>
        Public ReadOnly Property LowLimit As GenericProperty(Of Boolean)
            Get
                Return Properties("LowLimit")
            End Get
        End Property
        Public Sub New(prop As ExtendedBitFieldProperty)
            MyBase.New(prop)
        End Sub
        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            ' DirectCast throws InvalidCastException if ModelObject is not an
            ' ExtendedBitFieldProperty; the constructor accepts only that type.
            Dim limitsField As ExtendedBitFieldProperty = DirectCast(ModelObject, ExtendedBitFieldProperty)
            ' High limit is bit 1 and low limit is bit 2. Bit 0 is not bound.
            AddViewModelPropertyWithReference(limitsField.Bits(1), New GenericProperty(Of Boolean)(Me, NameOf(HighLimit)))
            ' Swapping these two indices would make each check box edit the other limit's bit.
            AddViewModelPropertyWithReference(limitsField.Bits(2), New GenericProperty(Of Boolean)(Me, NameOf(LowLimit)))
        End Sub
    End Class
End Namespace
