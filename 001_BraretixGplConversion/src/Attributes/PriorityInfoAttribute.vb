' Marks a class with a Priority and reads that mark back by reflection, falling back to
' Priority.NormalClass when a type carries no mark.
Namespace Attributes
''' <summary>
''' Represents the information associated with the priority.
''' </summary>
<AttributeUsage(AttributeTargets.Class)>
Public Class PriorityInfoAttribute
    Inherits Attribute

    Public Property Value As Priority

    Public Sub New(ByVal priority As Priority)
        Value = priority
    End Sub


    Public Overrides Function ToString() As String
        Return String.Format("Priority : {0}", Value.ToString)
    End Function

    ''' <summary>
    ''' Only attributes declared directly on the type are read (inherit is False), so a subclass of
    ''' a marked class gets the NormalClass default unless it is marked itself.
    ''' </summary>
    Public Shared Function GetAttribute(typevalue As Type) As PriorityInfoAttribute
        Dim attrs As PriorityInfoAttribute() = typevalue.GetCustomAttributes(GetType(PriorityInfoAttribute), False)

        If Not attrs Is Nothing AndAlso attrs.Length > 0 Then
            Return attrs(0)
        End If

        Return New PriorityInfoAttribute(Priority.NormalClass)
    End Function
End Class
End Namespace
