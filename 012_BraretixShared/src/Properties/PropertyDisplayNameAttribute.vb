Imports System.ComponentModel

Namespace Properties

    ''' <summary>
    ''' Allows to specify a name for property, with different rooting.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
	Public NotInheritable Class PropertyDisplayNameAttribute
		Inherits DisplayNameAttribute

		''' <summary>
		''' Creates a new instance of the attribute.
		''' </summary>
		''' <param name="displayName">How the property should be displayed within a collection or grid.</param>
		Public Sub New(ByVal displayName As String)
			' Derives from DisplayNameAttribute, so lookups for DisplayNameAttribute that include
			' derived types return this name too.
			MyBase.New(displayName)
		End Sub

	End Class

End Namespace
