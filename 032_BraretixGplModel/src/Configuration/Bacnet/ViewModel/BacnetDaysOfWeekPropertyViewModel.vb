' Presents a BACnet day-of-week bit field as seven Boolean view properties and can report their
' states as one comma-separated string. The constructor passes the field to the base view model,
' and the InitializeViewProperties override binds each day property to one bit of that field.
' After that, the day getters look those properties up by name, and GetValuesAsBitString reads
' their current values in Monday-to-Sunday order.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.BACnet.Model
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet.ViewModel
    ''' <summary>
    ''' Edits a day-of-week bit field as seven check boxes, one per day.
    ''' </summary>
    Public Class BacnetDaysOfWeekPropertyViewModel
        Inherits ResourcePropertyViewModel

        ''' <summary>
        ''' Returns the base Name unchanged; the override only carries the Operational attribute for
        ''' this type.
        ''' </summary>
        <Operational(False, PropertyOperationState.View)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property
        <DisplayName("Sun")>
        Public ReadOnly Property Sunday As GenericProperty(Of Boolean)
            Get
                ' The key is the same text that NameOf(Sunday) supplies in
                ' InitializeViewProperties, so the property and this literal must be renamed
                ' together; the other day getters follow the same rule.
                Return Properties("Sunday")
            End Get
        End Property
        <DisplayName("Mon")>
        Public ReadOnly Property Monday As GenericProperty(Of Boolean)
            Get
                Return Properties("Monday")
            End Get
        End Property
        <DisplayName("Tue")>
        Public ReadOnly Property Tuesday As GenericProperty(Of Boolean)
            Get
                Return Properties("Tuesday")
            End Get
        End Property
        <DisplayName("Wed")>
        Public ReadOnly Property Wednesday As GenericProperty(Of Boolean)
            Get
                Return Properties("Wednesday")
            End Get
        End Property
        <DisplayName("Thu")>
        Public ReadOnly Property Thursday As GenericProperty(Of Boolean)
            Get
                Return Properties("Thursday")
            End Get
        End Property
        <DisplayName("Fri")>
        Public ReadOnly Property Friday As GenericProperty(Of Boolean)
            Get
                Return Properties("Friday")
            End Get
        End Property
        <DisplayName("Sat")>
        Public ReadOnly Property Saturday As GenericProperty(Of Boolean)
            Get
                Return Properties("Saturday")
            End Get
        End Property
        ''' <summary>
        ''' InitializeViewProperties casts ModelObject back to BitFieldProperty with DirectCast,
        ''' which throws if the object is of any other type.
        ''' </summary>
        Public Sub New(prop As BitFieldProperty)
            MyBase.New(prop)
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            Dim prop As BitFieldProperty = DirectCast(ModelObject, BitFieldProperty)
            ' Sunday is bit 1, and Monday through Saturday run down from bit 7 to bit 2. Bit 0 is
            ' not bound. For example, Monday alone sets only bit 7.
            AddViewModelPropertyWithReference(prop.Bits(1), New GenericProperty(Of Boolean)(Me, NameOf(Sunday)))
            ' Each call creates a new Boolean view property named after a day and links it to the
            ' chosen bit, so the bit indices, not the order of these calls, decide which day a bit
            ' means.
            AddViewModelPropertyWithReference(prop.Bits(7), New GenericProperty(Of Boolean)(Me, NameOf(Monday)))
            AddViewModelPropertyWithReference(prop.Bits(6), New GenericProperty(Of Boolean)(Me, NameOf(Tuesday)))
            AddViewModelPropertyWithReference(prop.Bits(5), New GenericProperty(Of Boolean)(Me, NameOf(Wednesday)))
            AddViewModelPropertyWithReference(prop.Bits(4), New GenericProperty(Of Boolean)(Me, NameOf(Thursday)))
            AddViewModelPropertyWithReference(prop.Bits(3), New GenericProperty(Of Boolean)(Me, NameOf(Friday)))
            AddViewModelPropertyWithReference(prop.Bits(2), New GenericProperty(Of Boolean)(Me, NameOf(Saturday)))
        End Sub
        ''' <summary>
        ''' Lists the days from Monday to Sunday, which is not the bit order. Each day is written as
        ''' Boolean.ToString and separated by commas. For example, Monday plus Sunday gives
        ''' "True,False,False,False,False,False,True".
        ''' </summary>
        Public Function GetValuesAsBitString() As String
            ' Values are read at call time, so the string follows the current bit states; with no
            ' day set it is seven "False" entries joined by six commas.
            Return String.Empty +
                Monday.Value.ToString + "," +
                Tuesday.Value.ToString + "," +
                Wednesday.Value.ToString + "," +
                Thursday.Value.ToString + "," +
                Friday.Value.ToString + "," +
                Saturday.Value.ToString + "," +
                Sunday.Value.ToString
        End Function
    End Class
End Namespace
