' Describes one text line on an LCD screen: its text, a bold flag and a color index, each kept as
' a generic property registered in InitializeProperties. The color index is picked from the list
' GetColors builds out of LcdScreenColorHelper.ColorDefinitions, which the CustomEnumProvider
' attribute names by string. GetStringColorCode and GetColor go the other way, mapping the stored
' index back to its definition by comparing string forms. When no definition matches, they return
' an empty string or Color.Empty.
Imports System.Collections.Generic
Imports System.Drawing
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports System.ComponentModel

Namespace Configuration.Common.ViewModel
    <DisplayName("")>
    Public Class CommonLcdScreenTextLineInfo
        Inherits Braretix.Shared.Properties.Component

        <Browsable(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <DisplayName("")>
        <BindableProperty(False)>
        Public ReadOnly Property Text As GenericProperty(Of String)
            Get
                Return CType(Properties("Text"), GenericProperty(Of String))
            End Get
        End Property

        <DisplayName("")>
        <BindableProperty(False), DefaultValue(False)>
        Public ReadOnly Property IsBold As GenericProperty(Of Boolean)
            Get
                Return CType(Properties("IsBold"), GenericProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' The choices come from the method named "GetColors", so that name and this attribute
        ''' argument must stay in step.
        ''' </summary>
        <DisplayName("")>
        <BindableProperty(False), CustomEnumProvider("GetColors", False, True)>
        Public ReadOnly Property ColorIndex As GenericProperty(Of Int32)
            Get
                Return CType(Properties("ColorIndex"), GenericProperty(Of Int32))
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(text As String, isBold As Boolean)
            ' The color index defaults to 0; if no definition has code 0, GetColor gives
            ' Color.Empty and GetStringColorCode gives an empty string.
            Me.New(text, isBold, 0)
        End Sub

        Public Sub New(text As String, isBold As Boolean, colorIndex As Int32)
            Me.Text.Value = text
            Me.IsBold.Value = isBold
            Me.ColorIndex.Value = colorIndex
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            AddProperty(New GenericProperty(Of String)(Me, "Text"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "IsBold"))
            AddProperty(New GenericProperty(Of Int32)(Me, "ColorIndex"))
        End Sub

        ''' <summary>
        ''' Each definition becomes one enum member whose value is its color code as a Double, shown
        ''' with its name and a swatch image.
        ''' </summary>
        Private Function GetColors() As List(Of PropertyEnumMember)
            Dim result As New List(Of PropertyEnumMember)
            For Each col As LcdScreenColorDefinition In LcdScreenColorHelper.ColorDefinitions
                result.Add(New PropertyEnumMember(CDbl(col.ColorCodeValue), col.ColorName, LcdScreenColorHelper.GetColorImage(col.Color)))
            Next
            Return result
        End Function

        Public Function GetStringColorCode() As String
            For Each col As LcdScreenColorDefinition In LcdScreenColorHelper.ColorDefinitions
                ' Both sides are compared as text: ColorIndex 3 gives "3" and matches a definition
                ' whose code converts to "3". The first match in definition order wins.
                If String.Equals(CStr(ColorIndex.Value), CStr(col.ColorCodeValue), StringComparison.InvariantCultureIgnoreCase) Then
                    Return col.ColorCodeString
                End If
            Next
            ' An index with no matching definition yields an empty string rather than a code.
            Return String.Empty
        End Function

        Public Function GetColor() As System.Drawing.Color
            For Each col As LcdScreenColorDefinition In LcdScreenColorHelper.ColorDefinitions
                If String.Equals(CStr(ColorIndex.Value), CStr(col.ColorCodeValue), StringComparison.InvariantCultureIgnoreCase) Then
                    Return col.Color
                End If
            Next
            ' An unmatched index gives Color.Empty, so callers can tell it apart from a real
            ' color.
            Return Drawing.Color.Empty
        End Function
    End Class

End Namespace
