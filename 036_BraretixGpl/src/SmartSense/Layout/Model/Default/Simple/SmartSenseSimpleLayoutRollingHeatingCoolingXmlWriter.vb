Imports Braretix.Gpl.SmartSense.Layout.Model
Imports Braretix.Gpl.SmartSense.Layout.Model.XmlWriter
Imports System.Xml
Imports Braretix.Shared.Properties

Namespace SmartSense.Layout.Model.Default.Simple
    ''' <summary>
    ''' Represents a smartsenseSimpleLayoutRollingHeatingCoolingXmlWriter
    ''' </summary>
    Public Class SmartSenseSimpleLayoutRollingHeatingCoolingXmlWriter
        Inherits SmartSenseLayoutSimpleComponentXmlWriter

#Region "Public Properties"
        ''' <summary>
        ''' Gets or sets the object to write
        ''' </summary>
        ''' <value>The object to write.</value>
        Overloads Property ObjectToWrite() As SmartSenseSimpleLayoutRollingHeatingCooling
            Get
                ' DirectCast throws InvalidCastException if the base object is not a heating and
                ' cooling tile.
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseSimpleLayoutRollingHeatingCooling)
            End Get
            Set(ByVal value As SmartSenseSimpleLayoutRollingHeatingCooling)
                ' Stores into the base property, so both views share one object.
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Determines whether this instance can write the given type.
        ''' </summary>
        ''' <param name="objectType">Type of the object.</param>
        ''' <returns><c>true</c> if this instance [can write] the specified type;
        ''' otherwise, <c>false</c>.</returns>
        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            ' Also accepts subclasses of the heating and cooling tile.
            Return GetType(SmartSenseSimpleLayoutRollingHeatingCooling).IsAssignableFrom(objectType)
        End Function

#End Region

#Region "Serialization"

        Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As XmlNode)
            If prop Is Me.ObjectToWrite.Visible OrElse ObjectToWrite.Visible.Value Then
                MyBase.WritePropertyToXmlNode(prop, node)
            End If
        End Sub

#End Region

    End Class
End Namespace
