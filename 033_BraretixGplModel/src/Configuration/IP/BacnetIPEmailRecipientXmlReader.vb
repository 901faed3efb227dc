Namespace Configuration.IP
''' <summary>
''' Reads BacnetIPEmailRecipient components. No property is overridden, so every element goes
''' through the default ComponentXmlReader handling, including the time and day elements that the
''' writer formats itself.
''' </summary>
Public Class BacnetIPEmailRecipientXmlReader
    Inherits [Shared].Properties.ComponentXmlReader
    ''' <summary>
    '''     Gets or sets the object to read.
    ''' </summary>
    ''' <value>The object to read.</value>
    Public Overloads Property ObjectToRead() As BacnetIPEmailRecipient
        Get
            ' DirectCast throws InvalidCastException if the base object is not a
            ' BacnetIPEmailRecipient.
            Return DirectCast(MyBase.ObjectToRead, BacnetIPEmailRecipient)
        End Get
        Set(ByVal value As BacnetIPEmailRecipient)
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
        Return GetType(BacnetIPEmailRecipient).IsAssignableFrom(objectType)
    End Function
End Class
End Namespace
