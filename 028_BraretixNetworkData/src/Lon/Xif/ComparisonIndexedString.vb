Namespace Lon.Xif

    ''' <summary>
    ''' This class is used to compare string value in sort method of system described in CLI references
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ComparisonIndexedString(Of T)
        Implements IComparer(Of T)

        ''' <summary>
        ''' Gets or sets the name of the property that will be used as query name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PropertyQueryPath() As String

        ''' <summary>
        ''' Creates a new ComparisonIndex 
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal propertyQueryPath As String)
            ''Defines the name that represents the link to the 
            Me.PropertyQueryPath = propertyQueryPath
        End Sub

        ''' <summary>
        ''' Orders items by the string form of the property named in PropertyQueryPath.
        ''' </summary>
        Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements System.Collections.Generic.IComparer(Of T).Compare
            Return CompareObjectByProperty(x, y, Me.PropertyQueryPath)
        End Function

        ''' <summary>
        ''' Represents the method the compare the value of two string properties
        ''' </summary>
        ''' <param name="obj1">The object which the comparison is applied on </param>
        ''' <param name="obj2">The object which the comparison is applied on </param>
        ''' <param name="propertyName">The property name by which the process compare is executed</param>
        ''' <returns>
        ''' An integer value that manifest with signed number the result of the comparison
        ''' </returns>
        ''' <remarks></remarks>
        Public Shared Function CompareObjectByProperty(ByVal obj1 As Object, ByVal obj2 As Object, ByVal propertyName As String) As Integer
            ' Nothing converts to 0 here, so a null on either side compares as equal.
            If obj1 Is Nothing OrElse obj2 Is Nothing Then
                Return Nothing
            End If

            Dim obj1Property As String = String.Empty
            Dim obj2Property As String = String.Empty

            'define the flags used to get the Property
            Dim flags As System.Reflection.BindingFlags = _
                System.Reflection.BindingFlags.Instance Or _
                System.Reflection.BindingFlags.Public Or _
                System.Reflection.BindingFlags.NonPublic Or _
                System.Reflection.BindingFlags.GetProperty

            ' Non-public instance properties are found too, and the name match is case-sensitive.
            ' A missing property throws here and the error is passed on to the caller. A property
            ' whose value is Nothing is compared as a null string, which sorts before any text.
            Dim value1 As Object = obj1.GetType.InvokeMember(propertyName, flags, Nothing, obj1, Nothing)
            Dim value2 As Object = obj2.GetType.InvokeMember(propertyName, flags, Nothing, obj2, Nothing)
            obj1Property = If(value1 Is Nothing, Nothing, value1.ToString)
            obj2Property = If(value2 Is Nothing, Nothing, value2.ToString)

            ' The comparison is culture-sensitive and case-sensitive.
            Return String.Compare(obj1Property, obj2Property)
        End Function

    End Class
End Namespace
