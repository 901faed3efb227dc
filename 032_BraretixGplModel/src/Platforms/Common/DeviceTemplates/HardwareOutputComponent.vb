' Describes the feature set of a device's hardware outputs from one template XML element, the same
' way HardwareInputComponent does for inputs. The constructor stores a default feature value and a
' dictionary of per-index Override elements. GetHardwareOutputFeatures answers for one output in
' this order: None past the base component's MaximumQuantity, then a matching override, then the
' default.
Imports System.Collections.Generic
Imports System.ComponentModel.Design
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Platforms.Common.DeviceTemplates
    ''' <summary>
    ''' Represents the HardwareOutput component.
    ''' </summary>
    Public Class HardwareOutputComponent
        Inherits DeviceTemplateComponent

#Region " Attributes "

        Private m_DefaultFeatures As HardwareOutputFeatures
        ''' <summary>
        ''' One entry per Override element, keyed by its index; a repeated index makes
        ''' Dictionary.Add throw ArgumentException while the component is being built.
        ''' </summary>
        Private m_Overrides As New Dictionary(Of Integer, HardwareOutputOverride)

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the default features supported by the hardware outputs.
        ''' </summary>
        Public ReadOnly Property DefaultFeatures() As HardwareOutputFeatures
            Get
                Return m_DefaultFeatures
            End Get
        End Property

#End Region

#Region " Initialization "

        ''' <summary>
        ''' Creates a new <see cref="HardwareOutputComponent"></see> from the given XML element.
        ''' </summary>
        Public Sub New(node As XmlNode, template As DeviceTemplate)
            MyBase.New(node, template)

            Dim defaultFeatures As String = template.TemplateManager.GetAttributeValue("defaultFeatures", node, [String].Empty)
            ' Parsed case-insensitively; an unrecognised name throws, and an absent attribute
            ' leaves the enum's zero value as the default.
            If Not String.IsNullOrEmpty(defaultFeatures) Then
                Me.m_DefaultFeatures = [Enum].Parse(GetType(HardwareOutputFeatures), defaultFeatures, True)
            End If

            Dim [overrides] As XmlNodeList = node.SelectNodes("child::Override")

            For Each xmlOverride As XmlNode In [overrides]
                Dim newOverride = New HardwareOutputOverride(xmlOverride)

                Me.m_Overrides.Add(newOverride.Index, newOverride)
            Next
        End Sub

        ''' <summary>
        ''' Gets the HardwareOutput features for the specified index.
        ''' </summary>
        ''' <returns>A <see cref="HardwareOutputFeatures"></see> value.</returns>
        Public Function GetHardwareOutputFeatures(index As Integer) As HardwareOutputFeatures
            ' With a MaximumQuantity of 4, indexes 4 and above return None even if an override
            ' names them. Negative indexes pass this check and get an override or the default.
            If index >= Me.MaximumQuantity Then
                Return HardwareOutputFeatures.None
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
    Public Class HardwareOutputOverride
        Private m_Index As Integer
        Private m_Features As HardwareOutputFeatures

        Public ReadOnly Property Index() As Integer
            Get
                Return Me.m_Index
            End Get
        End Property

        Public ReadOnly Property Features() As HardwareOutputFeatures
            Get
                Return m_Features
            End Get
        End Property

        Public Sub New(node As XmlNode)
            ' Overrides without an index attribute target output 0.
            Me.m_Index = XmlTools.GetAttributeValue("index", node, 0)

            Dim features As String = XmlTools.GetAttributeValue("features", node, [String].Empty)
            ' An override lacking a features attribute still takes part in the lookup, giving its
            ' index the enum's zero value instead of the default.
            If Not String.IsNullOrEmpty(features) Then
                Me.m_Features = [Enum].Parse(GetType(HardwareOutputFeatures), features, True)
            End If
        End Sub
    End Class
End Namespace
