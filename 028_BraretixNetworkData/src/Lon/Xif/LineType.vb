' Builds a line whose fields are described by the members of an enum linked through a
' LinkTypeAttribute. InitializeType sizes the field array from the member count and creates each
' field by reflection from the member's DisplayNameAttribute. Each field is stored at the slot
' equal to its member's integer value, so members must number 0 to n-1. GetLine walks the members
' in value order and appends each field's definition value. PutLine splits incoming text on spaces
' and hands each piece to the field at the same position.
Imports System.ComponentModel

Namespace Lon.Xif
    Public Class LineType : Inherits Line
        ''' <summary>
        ''' Gets or Sets the item's attribute
        ''' </summary>
        ''' <returns>Item's attribute.</returns>
        Public Shadows Property Attribute() As LinkTypeAttribute
            Get
                Return DirectCast(MyBase.Attribute, LinkTypeAttribute)
            End Get
            Set(value As LinkTypeAttribute)
                MyBase.Attribute = value
            End Set
        End Property

        ''' <summary>
        ''' Line Constructor
        ''' </summary>
        ''' <param name="value">Item's attribute</param>
        Public Sub New(value As LinkTypeAttribute)
            MyBase.New(value)
        End Sub
        ''' <summary>
        ''' Applied field declarations.
        ''' </summary>
        Protected Overrides Sub InitializeType()
            Type = Attribute.LinkedType
            ' A missing linked type leaves the field array untouched.
            If Type Is Nothing Then Return

            ReDim m_Field(System.Enum.GetValues(Type).Length - 1)
            For Each item As [Enum] In [Enum].GetValues(Type)
                Dim attr As DisplayNameAttribute = Tools.GetEnumMemberAttribute(Of DisplayNameAttribute)(item)
                ' The attribute is passed as the only constructor argument, so FieldType must have
                ' a constructor that accepts it.
                Me(Convert.ToInt32(item)) = CType(Activator.CreateInstance(attr.FieldType, attr), Field)
            Next
        End Sub
        ''' <summary>
        ''' Generate LON Line.
        ''' </summary>
        ''' <returns>Line</returns>
        Public Overrides Function GetLine() As String
            Dim result As String = MyBase.GetLine()
            Dim space As String = String.Empty

            For Each item As [Enum] In [Enum].GetValues(Type)
                Dim condition As ConditionalAttribute = Tools.GetEnumMemberAttribute(Of ConditionalAttribute)(item)
                ' A field whose value text equals its ConditionalAttribute value is left out, and
                ' the spacing state stays as it was.
                If (Not condition Is Nothing AndAlso condition.Value.Equals(Me(Convert.ToInt32(item)).Value.ToString)) Then
                    Continue For
                End If

                Dim sep As FieldSeparatorAttribute = Tools.GetEnumMemberAttribute(Of FieldSeparatorAttribute)(item)
                If Not sep Is Nothing Then
                    result &= String.Format("{0}{1}{2}", sep.Prefix, Me(Convert.ToInt32(item)).GetDefinitionValue(), sep.Extension)
                Else
                    ' Without a separator attribute, fields are joined by one space, with none
                    ' before the first appended one. For example, definition values 3 and 5 after
                    ' an empty base line give "3 5".
                    result &= String.Format("{0}{1}", space, Me(Convert.ToInt32(item)).GetDefinitionValue())
                End If

                space = " "
            Next

            Return result
        End Function
        ''' <summary>
        ''' Make line value explicit
        ''' </summary>
        ''' <param name="value">Value to be put in the line.</param>
        Public Overrides Sub PutLine(value As String)
            For Each item As [Enum] In [Enum].GetValues(Type)
                Dim index As Integer = Convert.ToInt32(item)
                ' Splitting on single spaces keeps empty pieces, so "1  2" yields three parts and
                ' field 1 receives an empty string.
                Dim reducedValue = value.Split(" "c)
                If index >= reducedValue.Length Then Continue For

                Me(index).SetValue(reducedValue(index))
            Next
        End Sub
    End Class
End Namespace
