' A ShortStack generic block for a numeric value; the shared value-object base provides its ports
' and dependencies, and this class sets name, image and width and names ShortStackNumericValue as
' its prime block type.
Imports System.Runtime.Serialization

Namespace Shapes.Blocks.ShortStack

    <Serializable(), SinglePlatformRequirement("ShortStack"), ContextualHelp(817)>
    Public Class GenericShortStackNumericValue
        Inherits GenericShortStackValueObject

        Public Overrides ReadOnly Property ProgrammaticName As String
            Get
                Return "Generic Numeric Value"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("VariableNumeric")
        End Function

        Public Sub New()
            MyBase.New()
            ' Overrides the base width of 132 set in MyBase.New; unlike the Boolean variant, the
            ' output is given no format here.
            Width = 144
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function Clone() As Shape
            Dim newBlock As New GenericShortStackNumericValue
            CopyShapeProperties(newBlock)
            Return newBlock
        End Function

        Public Overrides Function GetPrimeBlockType() As System.Type
            Return GetType(ShortStackNumericValue)
        End Function

    End Class

End Namespace
