' Describes the feature set of a device's hardware inputs from one template XML element. A default
' feature value applies to every input, and Override child elements replace it for single input
' indexes. The constructor parses both into a default value and an index-keyed dictionary.
' GetHardwareInputFeatures then resolves one input by checking the base component's
' MaximumQuantity first, then the overrides, then the default.
Imports System.Collections.Generic
Imports System.ComponentModel.Design
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Platforms.Common.DeviceTemplates
    ''' <summary>
    ''' Represents the HardwareInput component.
    ''' </summary>
    Public Class HardwareInputComponent
        Inherits DeviceTemplateComponent

#Region " Attributes "

        Private m_DefaultFeatures As HardwareInputFeatures
        ''' <summary>
        ''' Keyed by each override's index; Dictionary.Add throws ArgumentException if two Override
        ''' elements carry the same index.
        ''' </summary>
        Private m_Overrides As New Dictionary(Of Integer, HardwareInputOverride)

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the default features supported by the hardware inputs.
        ''' </summary>
        Public ReadOnly Property DefaultFeatures() As HardwareInputFeatures
            Get
                Return m_DefaultFeatures
            End Get
        End Property

#End Region

#Region " Initialization "

        ''' <summary>
        ''' Creates a new <see cref="HardwareInputComponent"></see> from the given XML element.
        ''' </summary>
        Public Sub New(node As XmlNode, template As DeviceTemplate)
            MyBase.New(node, template)

            Dim defaultFeatures As String = template.TemplateManager.GetAttributeValue("defaultFeatures", node, [String].Empty)
            ' Enum.Parse ignores case here and throws on an unknown name; when the attribute is
            ' absent, the field keeps the enum's zero value.
            If Not String.IsNullOrEmpty(defaultFeatures) Then
                Me.m_DefaultFeatures = [Enum].Parse(GetType(HardwareInputFeatures), defaultFeatures, True)
            End If

            Dim [overrides] As XmlNodeList = node.SelectNodes("child::Override")

            For Each xmlOverride As XmlNode In [overrides]
                Dim newOverride = New HardwareInputOverride(xmlOverride)

                Me.m_Overrides.Add(newOverride.Index, newOverride)
            Next
        End Sub

        ''' <summary>
        ''' Gets the HardwareInput features for the specified index.
        ''' </summary>
        ''' <returns>A <see cref="HardwareInputFeatures"></see> value.</returns>
        Public Function GetHardwareInputFeatures(index As Integer) As HardwareInputFeatures
            ' Indexes at or beyond MaximumQuantity report None regardless of overrides. A negative
            ' index is not caught here and falls through to the override lookup and then the
            ' default.
            If index >= Me.MaximumQuantity Then
                Return HardwareInputFeatures.None
            End If

            If Me.m_Overrides.ContainsKey(index) Then
                Return Me.m_Overrides(index).Features
            End If

            Return Me.m_DefaultFeatures
        End Function

#End Region
    End Class

    ''' <summary>
    ''' Represents a specific feature override.
    ''' </summary>
    Public Class HardwareInputOverride
        Private m_Index As Integer
        Private m_Features As HardwareInputFeatures

        Public ReadOnly Property Index() As Integer
            Get
                Return Me.m_Index
            End Get
        End Property

        Public ReadOnly Property Features() As HardwareInputFeatures
            Get
                Return m_Features
            End Get
        End Property

        Public Sub New(node As XmlNode)
            ' A missing index attribute reads as 0, so such an override applies to the first
            ' input.
            Me.m_Index = XmlTools.GetAttributeValue("index", node, 0)

            Dim features As String = XmlTools.GetAttributeValue("features", node, [String].Empty)
            ' Without a features attribute, the override keeps the enum's zero value, which still
            ' replaces the default for its index.
            If Not String.IsNullOrEmpty(features) Then
                Me.m_Features = [Enum].Parse(GetType(HardwareInputFeatures), features, True)
            End If
        End Sub
    End Class
End Namespace
