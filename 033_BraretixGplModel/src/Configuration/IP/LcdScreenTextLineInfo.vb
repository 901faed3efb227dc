' Describes one text line of an LCD screen page: its text, whether it is bold, and a color index
' chosen from the shared color definitions. The index is the stored value. GetColor and
' GetStringColorCode map it back to a definition by scanning the same ColorDefinitions list that
' GetColors offers as choices.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    ''' <summary>
    ''' LCD Setup Screen pages STRUCTURE related classes.
    ''' </summary>
    <Serializable>
    <XmlElementName("Line")>
    <DisplayName("")>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class LcdScreenTextLineInfo
        Inherits [Shared].Properties.Component

#Region " Properties "

        <Browsable(False)>
        <XmlVisible(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' The text is written as the element's own value rather than as a child element.
        ''' </summary>
        <DisplayName("")>
        <XmlRepresentation(XmlRepresentation.AsValue)>
        <BindableProperty(False)>
        Public ReadOnly Property Text As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("Text"), GenericProperty(Of String))
            End Get
        End Property

        <DisplayName("")>
        <DefaultValue(False)>
        <XmlElementName("Bold")>
        <XmlRepresentation(XmlRepresentation.Element)>
        <BindableProperty(False)>
        Public ReadOnly Property IsBold As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Properties("IsBold"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Choices come from GetColors, which the attribute names as text, so the method name and
        ''' this string must change together.
        ''' </summary>
        <DisplayName("")>
        <XmlRepresentation(XmlRepresentation.Element)>
        <CustomEnumProvider("GetColors", False, True)>
        <BindableProperty(False)>
        Public ReadOnly Property ColorIndex As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("ColorIndex"), GenericProperty(Of Integer))
            End Get
        End Property

#End Region 'Properties

#Region " Methods "

        ''' <summary>
        ''' These keys must match the ones the property getters look up in Properties.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of String)(Me, "Text"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "IsBold"))
            AddProperty(New GenericProperty(Of Integer)(Me, "ColorIndex"))
        End Sub

        Private Function GetColors() As List(Of PropertyEnumMember)
            Dim colorEnun As New List(Of PropertyEnumMember)
            For Each c As LcdScreenColorDefinition In LcdScreenColorHelper.ColorDefinitions
                ' Each choice's value is the definition's code value, which is what ColorIndex
                ' stores, and it carries the definition's name and a preview image.
                colorEnun.Add(New PropertyEnumMember(c.ColorCodeValue, c.ColorName, LcdScreenColorHelper.GetColorImage(c.Color)))
            Next
            Return colorEnun
        End Function

        Public Function GetStringColorCode() As String
            For Each c As LcdScreenColorDefinition In LcdScreenColorHelper.ColorDefinitions
                ' The stored index and the code value are compared as text ignoring case, and the
                ' first matching definition wins.
                If String.Equals(ColorIndex.Value, c.ColorCodeValue, StringComparison.InvariantCultureIgnoreCase) Then
                    Return c.ColorCodeString
                End If
            Next
            ' With no matching definition the result is an empty string, so callers must handle
            ' that case.
            Return String.Empty
        End Function

        Public Function GetColor() As Color
            For Each c As LcdScreenColorDefinition In LcdScreenColorHelper.ColorDefinitions
                If String.Equals(ColorIndex.Value, c.ColorCodeValue, StringComparison.InvariantCultureIgnoreCase) Then
                    Return c.Color
                End If
            Next
            ' An index with no matching definition yields Color.Empty instead of an exception.
            Return Color.Empty
        End Function

#End Region 'Methods

#Region " Overrides "
        Public Sub New()
            ' Nothing for the moment.
        End Sub

        Public Sub New(text As String, isBold As Boolean)
            ' Lines built without a color use index 0.
            Me.New(text, isBold, 0)
        End Sub

        Public Sub New(text As String, isBold As Boolean, colorIndex As Integer)
            Me.Text.Value = text
            Me.IsBold.Value = isBold
            Me.ColorIndex.Value = colorIndex
        End Sub
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region ' Overrides 


    End Class

End Namespace
