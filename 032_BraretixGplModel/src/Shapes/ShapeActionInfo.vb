Imports System.Drawing

Namespace Shapes
    ''' <summary>
    ''' An action offered on a shape (context menu verb); the object handed to the callbacks is the
    ''' shape.
    ''' </summary>
    Public Class ShapeActionInfo
        Inherits ObjectActionInfo

        Public Sub New(ByVal text As String, ByVal smallImage As Image, ByVal callback As ObjectActionCallback)
            MyBase.New(text, smallImage, callback)
        End Sub

        Public Sub New(ByVal text As String, ByVal smallImage As Image, ByVal callback As ObjectActionCallback, ByVal description As String, ByVal defaultWeight As Integer)
            MyBase.New(text, smallImage, callback, description, defaultWeight)
        End Sub

        Public Sub New(ByVal text As String, ByVal smallImage As Image, ByVal callback As ObjectActionCallback, ByVal description As String, ByVal defaultWeight As Integer, ByVal queryCallback As ObjectActionQueryCallback)
            MyBase.New(text, smallImage, callback, description, defaultWeight, queryCallback)
        End Sub

    End Class

    ''' <summary>
    ''' An action offered on a selection of several shapes; the object handed to the callbacks is
    ''' the selection.
    ''' </summary>
    Public Class ShapesActionInfo
        Inherits ObjectActionInfo

        Public Sub New(ByVal text As String, ByVal smallImage As Image, ByVal callback As ObjectActionCallback)
            MyBase.New(text, smallImage, callback)
        End Sub

    End Class

    ''' <summary>
    ''' A property shown for a shape in the property grid, read and written through callbacks.
    ''' </summary>
    Public Class ShapePropertyInfo
        Inherits ObjectPropertyInfo

        Public Sub New(ByVal text As String,
                       ByVal propertyType As Type,
                       ByVal getValueCallback As ObjectGetPropertyValueCallback,
                       ByVal setValueCallback As ObjectSetPropertyValueCallback,
                       ByVal description As String,
                       ByVal category As String,
                       ByVal queryCallback As ObjectPropertyQueryCallback)
            MyBase.New(text, propertyType, getValueCallback, setValueCallback, description, category, queryCallback)
        End Sub

    End Class
End Namespace
