' A ShortStack generic block for a Boolean value, built on the shared value-object base that
' supplies its ports; it changes only name, image, width and output format, and names
' ShortStackBooleanValue as its prime block type.
Imports System.Runtime.Serialization

Namespace Shapes.Blocks.ShortStack

    <Serializable(), SinglePlatformRequirement("ShortStack"), ContextualHelp(812)>
    Public Class GenericShortStackBooleanValue
        Inherits GenericShortStackValueObject

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Boolean Value"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("VariableBoolean")
        End Function

        Public Sub New()
            MyBase.New()

            Width = 144
            ' Only the designer constructor sets the Boolean output format; the deserialization
            ' constructor below leaves the output format untouched.
            OutputOutput.Format = New BooleanFormat
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim newBlock As New GenericShortStackBooleanValue
            CopyShapeProperties(newBlock)
            Return newBlock
        End Function

        Public Overrides Function GetPrimeBlockType() As System.Type
            Return GetType(ShortStackBooleanValue)
        End Function

    End Class

End Namespace
