' Reader and writer for a whole SmartSenseLayout. Both build their XML type-name resolver from the
' assemblies of the types that the layout's component manager supports, so component types in
' those assemblies can be resolved. The Parameters property is handled specially on both sides.
' Its contents go directly onto the layout node rather than into a child element, and the reader
' reads them back from that same node.
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Public Class SmartSenseLayoutXmlReader
    Inherits ComponentXmlReader

    Public Overloads Property [ObjectToRead] As SmartSenseLayout
        Get
            Return MyBase.ObjectToRead
        End Get
        Set
            MyBase.ObjectToRead = Value
        End Set
    End Property

    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
        Get
            ' Starts from the base resolver, or a new one if the base returns Nothing, and adds
            ' assemblies on every call to the getter.
            Dim resolver = If(MyBase.DefaultXmlTypeNameResolver, New XmlTypeNameResolver())
            Dim collection = Me.ObjectToRead.ComponentManager.SupportedComponentTypes

            ' Distinct makes sure each assembly is read once, even when many component types come
            ' from it.
            For Each assembly As Reflection.Assembly In (From type As Type In collection Select typeAssembly = type.Assembly).Distinct()
                resolver.ReadFromAssembly(assembly)
            Next

            Return resolver
        End Get
    End Property

    ''' <summary>
    ''' Parameters are read from the layout node itself, where SmartSenseLayoutXmlWriter writes them.
    ''' </summary>
    Protected Overrides Sub ReadPropertyFromXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
        ' Matches the Parameters property by reference. When its Value is Nothing, the base reader
        ' handles the property instead.
        If prop Is Me.ObjectToRead.Parameters AndAlso Me.ObjectToRead.Parameters.Value IsNot Nothing Then
            ObjectXmlHelper.ReadFromXmlNode(Me.ObjectToRead.Parameters.Value, node, False, Me.ReaderResolver)
        Else
            MyBase.ReadPropertyFromXmlNode(prop, node)
        End If
    End Sub

    Public Overrides Function CanRead(objectType As System.Type) As Boolean
        ' Accepts SmartSenseLayout and every subclass.
        Return GetType(SmartSenseLayout).IsAssignableFrom(objectType)
    End Function

End Class

Public Class SmartSenseLayoutXmlWriter
    Inherits ComponentXmlWriter

    Public Overloads Property ObjectToWrite As SmartSenseLayout
        Get
            Return MyBase.ObjectToWrite
        End Get
        Set
            MyBase.ObjectToWrite = Value
        End Set
    End Property

    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
        Get
            Dim resolver = If(MyBase.DefaultXmlTypeNameResolver, New XmlTypeNameResolver())
            Dim collection = Me.ObjectToWrite.ComponentManager.SupportedComponentTypes

            For Each assembly As Reflection.Assembly In (From type As Type In collection Select typeAssembly = type.Assembly).Distinct()
                resolver.ReadFromAssembly(assembly)
            Next

            Return resolver
        End Get
    End Property

    Public Overrides Function CanWrite(objectType As System.Type) As Boolean
        Return GetType(SmartSenseLayout).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Override this method to transform some composite properties/category into attributes.
    ''' </summary>
    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
        ' The inner If yields 1 only when the property is Parameters and its Value is set, so this
        ' test is the same as the reader's condition.
        If 1 = If(prop Is Me.ObjectToWrite.Parameters AndAlso Me.ObjectToWrite.Parameters.Value IsNot Nothing, 1, 0) Then
            ' Writes the parameters' own properties onto the layout node itself, which is where
            ' the reader looks for them.
            ObjectXmlHelper.WriteToXmlNode(Me.ObjectToWrite.Parameters.Value, node, False, Me.WriterResolver)
        Else
            MyBase.WritePropertyToXmlNode(prop, node)
        End If
    End Sub

End Class
