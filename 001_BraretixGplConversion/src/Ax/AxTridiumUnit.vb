Imports Braretix.Network.Data.Units

Namespace Ax

    ''' <summary>
    ''' A unit as a Niagara AX station writes it in its facets ("units=u:name;symbol;(dimension);
    ''' scale and offset"), tied to the engineering unit it stands for. Values convert through the
    ''' engineering unit; Scale and Offset are the station's own, written back into the facets.
    ''' </summary>
    Public Class AxTridiumUnit
        Inherits Unit

        Public ReadOnly Property TridiumUnitName As String

        Public ReadOnly Property TridiumUnitShort As String

        Public Shadows ReadOnly Property Scale As Double

        Public Shadows ReadOnly Property Offset As Double

        Public Sub New(ByVal unit As Unit, ByVal tridiumUnitName As String, ByVal tridiumUnitShort As String, ByVal scale As Double, ByVal offset As Double)
            ' Unit has no public constructor taking its values, so they are copied from the
            ' engineering unit.
            For Each field As Reflection.FieldInfo In GetType(Unit).GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                field.SetValue(Me, field.GetValue(unit))
            Next
            Me.TridiumUnitName = tridiumUnitName
            Me.TridiumUnitShort = tridiumUnitShort
            Me.Scale = scale
            Me.Offset = offset
        End Sub

    End Class

End Namespace
