' Writes any IPropertyWithUnits property to XML as the text of its BaseValue.
Imports System.Globalization

''' <summary>
''' Represents a class able to write the property to an XmlProperty.
''' </summary>
Public Class PropertyWithUnitsXmlWriter
    Inherits Braretix.Shared.Properties.GenericPropertyXmlWriter

#Region "Properties"
    Public Shadows Property ObjectToWrite As IPropertyWithUnits
        Get
            Return DirectCast(MyBase.ObjectToWrite, IPropertyWithUnits)
        End Get
        Set(value As IPropertyWithUnits)
            MyBase.ObjectToWrite = value
        End Set
    End Property
#End Region

#Region "Constructors"
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Accepts the interface itself and any type that implements it.
    ''' </summary>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return GetType(IPropertyWithUnits).IsAssignableFrom(objectType)
    End Function
#End Region

#Region "Protected methods"

#Region "Overriden methods"
    Protected Overrides Function GetStringValueForXml() As String
        ' The invariant culture keeps the text the same on every machine, so a value of 1.5 is
        ' written "1.5" and never "1,5".
        Return Convert.ToString(ObjectToWrite.BaseValue, CultureInfo.InvariantCulture)
    End Function
#End Region

#End Region


End Class
