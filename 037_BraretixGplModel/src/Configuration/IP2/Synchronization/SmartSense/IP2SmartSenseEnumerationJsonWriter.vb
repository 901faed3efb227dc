' Writes a SmartSense enumeration as IP2 JSON. It looks up the underlying Enumeration, names the
' container by the one-based index, takes the name from that enumeration and writes each member
' under "members" with the writers the resolver supplies. The looked-up enumeration is kept in a
' field so the later property overrides can use it.
Imports System.Linq
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Configuration.IP2.Synchronization.SmartSense
    ''' <summary>
    ''' The Json writer for an <see cref="SmartSenseEnumeration"/>.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2SmartSenseEnumerationJsonAttributeProvider))>
    Public Class IP2SmartSenseEnumerationJsonWriter
        Inherits ComponentJsonWriter

#Region "ObjectToWrite"


        ''' <summary>
        ''' Gets or sets the object to write.
        ''' </summary>
        Public Overloads Property ObjectToWrite() As SmartSenseEnumeration
            Get
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseEnumeration)
            End Get
            Set(value As SmartSenseEnumeration)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "WriteToToken"

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(SmartSenseEnumeration).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Set at the start of each InternalWriteToJToken call and read by WritePropertyToJObject
        ''' and WriteVirtualPropertiesToJObject. Those methods depend on it having been set for the
        ''' same object first.
        ''' </summary>
        Private m_Enumeration As Enumeration

        Protected Overrides Function InternalWriteToJToken(node As JToken, createContainerNode As Boolean) As JToken
            'Get internal enumeration
            m_Enumeration = ObjectToWrite.GetEnumeration()

            ' When there is no underlying enumeration, nothing is written and the given node is
            ' returned unchanged.
            If m_Enumeration Is Nothing Then
                Return node
            End If

            'We need to write element index here
            Dim actualNode As JToken = If(createContainerNode, JsonTools.AppendProperty(node, CStr(ObjectToWrite.Index + 1)), node)
            Return MyBase.InternalWriteToJToken(actualNode, createContainerNode)
        End Function

        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            If prop Is ObjectToWrite.Name Then
                ' The name comes from the underlying enumeration, not from the SmartSense object's
                ' own Name value.
                JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), m_Enumeration.Name)
            Else
                MyBase.WritePropertyToJObject(prop, node)
            End If
        End Sub

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)

            'Write members
            Dim membersParentNode = JsonTools.CreatePropertyFromPath(rootNode, "members")
            ' Each member is written by whichever writer the resolver holds for its type. For
            ' example, the platform extension registers the IP2 fixed value and range member
            ' writers.
            For Each mem As IEnumerationMember In m_Enumeration.Members
                ObjectJsonHelper.WriteToJToken(mem, membersParentNode, WriterResolver)
            Next
        End Sub

#End Region

    End Class
End Namespace
