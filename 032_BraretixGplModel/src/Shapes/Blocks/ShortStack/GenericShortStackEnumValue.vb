' Describes the ShortStack enum-value block by giving the shared value-block base its own display
' name, icon and default width. It also supplies a clone that keeps the same concrete type and
' names ShortStackEnumValue as its prime block type.
Imports Braretix.System
Imports Braretix.Gpl.Shared
Imports System.Xml.Serialization
Imports Braretix.Gpl.Info
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Platforms.ShortStack

Namespace Shapes.Blocks.ShortStack

    ''' <summary>
    ''' Ports and their setup come from GenericShortStackValueObject. This class only sets its name,
    ''' icon and width, and maps itself to ShortStackEnumValue.
    ''' </summary>
    <Serializable, SinglePlatformRequirement("ShortStack")> <ContextualHelp(814)> _
    Public Class GenericShortStackEnumValue
        Inherits GenericShortStackValueObject

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Enum Value"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("VariableEnum")
        End Function

        Public Sub New()

            MyBase.New()

            ' Assigned after MyBase.New, so 132 replaces any width the base constructor set.
            Me.Width = 132

        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' No width is assigned on this path, so deserialized blocks get whatever the base
            ' restores from info, not 132.
            MyBase.New(info, context)

        End Sub

        Public Overrides Function Clone() As Shape
            ' The new block starts at width 132 before CopyShapeProperties runs.
            Dim b As New GenericShortStackEnumValue()
            CopyShapeProperties(b)
            Return b
        End Function


        Public Overrides Function GetPrimeBlockType() As Type

            Return GetType(ShortStackEnumValue)

        End Function


    End Class
End Namespace
