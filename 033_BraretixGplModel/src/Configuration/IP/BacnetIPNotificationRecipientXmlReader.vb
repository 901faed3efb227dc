Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  ''' <summary>
  ''' Specialized XML reader for <see cref="BacnetIPNotificationRecipient"/> objects.
  ''' </summary>
  Public Class BacnetIPNotificationRecipientXmlReader
    Inherits Braretix.Shared.Properties.ComponentXmlReader

#Region " Constructor "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Initializes a new instance of the <see cref="BacnetIPNotificationRecipientXmlReader">BacnetIPNotificationRecipientXmlReader</see> class.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub New()

      MyBase.New()
    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	The component that is being read.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overloads Property ObjectToRead() As BacnetIPNotificationRecipient
      Get
        ' Throws InvalidCastException if the component is of another type. CanRead limits the
        ' reader to notification recipients and their subclasses.
        Return CType(MyBase.ObjectToRead, BacnetIPNotificationRecipient)
      End Get
      Set(ByVal value As BacnetIPNotificationRecipient)
        MyBase.ObjectToRead = value
      End Set
    End Property

    ''' <summary>
    ''' No property is read specially here; the base component reader reads every property of a
    ''' notification recipient.
    ''' </summary>
    Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
      Return GetType(BacnetIPNotificationRecipient).IsAssignableFrom(objectType)
    End Function

  End Class
End Namespace
