' A time-of-day structure property made of four unsigned 8-bit scalar elements: hour, minute,
' second and hundredth of a second.
Namespace Configuration
    Public Class TimeProperty
        Inherits StructureProperty

#Region "Fields"
#End Region

#Region "Public Properties"
        Public ReadOnly Property Hour() As ScalarProperty
            Get
                ' Elements are looked up by name, so these strings must match the names given to
                ' AddNewElement in the constructor.
                Return CType(Me.GetElement("Hour"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property Minute() As ScalarProperty
            Get
                Return CType(Me.GetElement("Minute"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property Second() As ScalarProperty
            Get
                Return CType(Me.GetElement("Second"), ScalarProperty)
            End Get
        End Property
        Public ReadOnly Property HundredthOfSecond() As ScalarProperty
            Get
                Return CType(Me.GetElement("HundredthOfSecond"), ScalarProperty)
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New(ByVal owner As Object, ByVal name As String)
            MyBase.New(owner, name)

            Me.AddNewElement(New ScalarProperty(Me, "Hour", ScalarPropertyType.UnsignedInteger8Bits))
            Me.AddNewElement(New ScalarProperty(Me, "Minute", ScalarPropertyType.UnsignedInteger8Bits))
            Me.AddNewElement(New ScalarProperty(Me, "Second", ScalarPropertyType.UnsignedInteger8Bits))
            Me.AddNewElement(New ScalarProperty(Me, "HundredthOfSecond", ScalarPropertyType.UnsignedInteger8Bits))

            ' Saving after all four elements exist makes the newly built state the baseline, so a
            ' fresh property doesn't start out as changed.
            Me.Save()
        End Sub
#End Region

#Region "Public Methods"
#End Region

#Region "Protected Methods"
#End Region

#Region "Private Methods"
#End Region

    End Class
End Namespace
