' Serves as the base for serializable resources that hold one scalar tree node and announce
' changes through the IValueHolder event and a "Value" property-change notification. CopyTo pushes
' this resource's node value into another constant resource, saves that target and fires both
' notifications on it. The node field is not serialized, so after deserialization ConstantValue is
' Nothing until something assigns it.
Imports Braretix.Gpl.Model.Helpers
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties

Namespace Configuration.NeuronChip
    <Serializable()>
    <IncludeInStatistics(True)>
    Public MustInherit Class NeuronChipConstantResource
        Inherits ConfigurableResource
        Implements IValueHolder

#Region "Private Data Members"
        ''' <summary>
        ''' Excluded from serialization, so the deserialization constructor leaves this Nothing.
        ''' </summary>
        <NonSerialized()>
        Private m_Value As Network.Data.Lon.Drf.ScalarTreeNode
#End Region

#Region " Events "

        Public Event ValueChanged(ByVal sender As Object,
                                  ByVal e As EventArgs) Implements IValueHolder.ValueChanged

#End Region

#Region "Properties"

        Public Property ConstantValue As Network.Data.Lon.Drf.ScalarTreeNode
            Get
                Return m_Value
            End Get
            Set(value As Network.Data.Lon.Drf.ScalarTreeNode)
                ' Assigning a node raises nothing; callers that want listeners informed call
                ' NotifyValueChanged themselves.
                m_Value = value
            End Set
        End Property

#End Region

#Region "Overridden methods"

        Protected Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Sub CopyTo(ByVal resource As ConfigurableResource)

            ' Targets of any other resource type are left untouched without error.
            If TypeOf resource Is NeuronChipConstantResource Then

                Dim nccrResource As NeuronChipConstantResource = DirectCast(resource, NeuronChipConstantResource)
                ' Copies only the inner Value into the target's existing node rather than sharing
                ' the node, so both ConstantValue references must already be set or a
                ' NullReferenceException follows.
                nccrResource.ConstantValue.Value = ConstantValue.Value
                nccrResource.Save()
                ' Notification comes after Save, so handlers run once the copied value has been
                ' saved.
                nccrResource.NotifyValueChanged()
            End If

        End Sub

#End Region

#Region " Methods "

        Public Sub NotifyValueChanged() Implements IValueHolder.NotifyValueChanged
            OnValueChanged(EventArgs.Empty)
            ' Raises the property change under the name "Value", not "ConstantValue", after the
            ' IValueHolder event.
            OnPropertyChanged(New PropertyChangedEventArgs(Me, "Value"))
        End Sub

        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

#End Region

    End Class

End Namespace
