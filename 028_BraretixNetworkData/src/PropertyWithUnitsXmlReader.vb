''' <summary>
''' Reads a property from XML for any object implementing IPropertyWithUnits: CanRead accepts
''' exactly those types, and each XML string value is handed to the object's FastSetBaseValue
''' through late binding, after which the object is saved so the value read is committed at once.
''' </summary>
Public Class PropertyWithUnitsXmlReader
    Inherits Braretix.Shared.Properties.GenericPropertyXmlReader

#Region "Properties"
    Public Shadows Property ObjectToRead As IPropertyWithUnits
        Get
            Return DirectCast(MyBase.ObjectToRead, IPropertyWithUnits)
        End Get
        Set(value As IPropertyWithUnits)
            MyBase.ObjectToRead = value
        End Set
    End Property
#End Region

#Region "Constructors"
#End Region

#Region "Public methods"

#Region "Overriden methods"
    Public Overrides Function CanRead(objectType As Type) As Boolean
        Return GetType(IPropertyWithUnits).IsAssignableFrom(objectType)
    End Function
#End Region

#End Region

#Region "Protected methods"

#Region "Overriden methods"
    Protected Overrides Sub SetStringValueFromXml(value As String)
        CObj(Me.ObjectToRead).FastSetBaseValue(value)
        MyBase.ObjectToRead.Save()
    End Sub
#End Region

#End Region

#Region "Private methods"
#End Region

End Class
