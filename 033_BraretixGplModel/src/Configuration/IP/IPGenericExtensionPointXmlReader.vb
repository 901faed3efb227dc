Namespace Configuration.IP
''' <summary>
'''     The <see cref="IPGenericExtensionPoint" /> xml reader
''' </summary>
Public Class IPGenericExtensionPointXmlReader
    Inherits [Shared].Properties.ComponentXmlReader
    ''' <summary>
    '''     Gets or sets the object to read.
    ''' </summary>
    ''' <value>The object to read.</value>
    Public Overloads Property ObjectToRead() As IPGenericExtensionPoint
        Get
            ' DirectCast throws InvalidCastException if the base object is not an
            ' IPGenericExtensionPoint.
            Return DirectCast(MyBase.ObjectToRead, IPGenericExtensionPoint)
        End Get
        Set(ByVal value As IPGenericExtensionPoint)
            MyBase.ObjectToRead = value
        End Set
    End Property


    ''' <summary>
    '''     Determines if this <see cref="ComponentXmlReader" /> instance can allocate or not an object of the type
    '''     <paramref name="objectType" /> .
    ''' </summary>
    ''' <param name="objectType">The type of the object to allocate.</param>
    ''' <returns><c>True</c>If this instance can allocate <paramref name="objectType" />, <c>False</c> otherwise.</returns>
    Public Overrides Function CanRead(objectType As Type) As Boolean
        ' Accepts derived types too. Reading is left entirely to the base reader, which also
        ' handles the Offset and Length elements the writer leaves out for most data types.
        Return GetType(IPGenericExtensionPoint).IsAssignableFrom(objectType)
    End Function

End Class
End Namespace
