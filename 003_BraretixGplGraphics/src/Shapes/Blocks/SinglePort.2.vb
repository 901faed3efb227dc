' Draws and manages a block that carries a single port, input or output, chosen by the shape type
' passed to the constructor. The constructor creates the graphic port and registers it with the
' inherited port lists. It also binds the GetFormat and GetPort delegates, so painting and
' LogicPort need no further type checks. The Location and Size setters copy each change into the
' model port before updating the base shape. Property changes raised by either port are raised
' again with this block as sender.
Imports System.Drawing

Namespace Shapes.Blocks
    Public MustInherit Class SinglePort
        Inherits Block

        Protected GetFormat As FormatByType
        Friend GetPort As PortByType

        Private WithEvents m_LogicPort As Model.Shapes.Blocks.ExportedPort
        Private WithEvents m_Port As Ports.Port
        Private m_TypeIndex As Edit.Enums.ShapeTypes

        ''' <summary>
        ''' The rounder is capped at 2, and the first rectangle uses the port's location with the
        ''' configured port size. Location and Size are set again at the end of the constructor.
        ''' Type values other than the two port types leave m_Port and both delegates unset.
        ''' </summary>
        Protected Sub New(ByVal port As Model.Shapes.Blocks.ExportedPort, ByVal gManager As Edit.GlobalManager, ByVal rounder As Integer, ByVal typeIndex As Edit.Enums.ShapeTypes)
            MyBase.New(New Rectangle(port.Location, gManager.Size(Edit.Enums.Sizes.Port)), gManager, Math.Min(2, rounder), typeIndex)
            LogicObject = port
            m_LogicPort = port
            HeaderHeight = 0
            BottomHeight = 0

            Dim b = GetBounds()
            m_TypeIndex = typeIndex

            Select Case typeIndex
                Case Edit.Enums.ShapeTypes.SingleInputPort
                    m_Port = New Ports.InputPort(port, b, Me, gManager)
                    AddToInputPortLists(port, m_Port, gManager, True)
                    GetFormat = AddressOf GetFormatInputPort
                    GetPort = AddressOf Me.InputPort
                Case Edit.Enums.ShapeTypes.SingleOutputPort
                    m_Port = New Ports.OutputPort(port, b, Me, gManager)
                    AddToOutputPortLists(port, m_Port, gManager, True)
                    GetFormat = AddressOf GetFormatOutputPort
                    GetPort = AddressOf Me.OutputPort
            End Select
            ' Setting Location after the port exists lets the override below also write the
            ' snapped point into the model port.
            Location = gManager.PointManager.GetSnapPoint(port.Location)
            ' Width comes from the model port's bounds, and height always comes from the
            ' SinglePortBlock size.
            Size = New Size(port.Bounds.Size.Width, gManager.Size(Edit.Enums.Sizes.SinglePortBlock).Height)
            UpdatePortLocation()
            MinimumWidth = 36
        End Sub

        Public Overrides Property Location() As Point
            Get
                Return MyBase.Location
            End Get
            Set(ByVal value As Point)
                ' The model port is updated first, and the write is skipped when its value already
                ' matches.
                If m_LogicPort IsNot Nothing AndAlso m_LogicPort.Location <> value Then
                    m_LogicPort.Location = value
                End If
                If MyBase.Location <> value Then
                    MyBase.Location = value
                End If
            End Set
        End Property

        Public ReadOnly Property LogicPort() As Model.Shapes.Blocks.IPort
            Get
                Return GetPort.Invoke.LogicPort
            End Get
        End Property

        Public Overrides Property Size() As Size
            Get
                Return MyBase.Size
            End Get
            Set(ByVal value As Size)
                ' The model bounds are rebuilt from the base location and the new size, but only
                ' when the model's size differs.
                If Not m_LogicPort Is Nothing Then
                    If Not m_LogicPort.Bounds.Size = value Then
                        m_LogicPort.Bounds = New Rectangle(MyBase.Location, value)
                    End If
                End If
                If MyBase.Size <> value Then
                    MyBase.Size = value
                    ' Only output-port blocks reposition their port when resized.
                    If TypeIndex = Edit.Enums.ShapeTypes.SingleOutputPort Then
                        UpdatePortLocation()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' The delegates and the model reference are cleared after the base disposal, and then the
        ''' graphic port this block created is disposed.
        ''' </summary>
        Public Overrides Sub Dispose()
            MyBase.Dispose()
            GetFormat = Nothing
            GetPort = Nothing
            m_LogicPort = Nothing
            If Not m_Port Is Nothing Then m_Port.Dispose()
            m_Port = Nothing
        End Sub

        Public Overrides Sub Move(ByVal newLocation As Point, Optional ByVal withUpdate As Boolean = True)
            MyBase.Move(newLocation, withUpdate)
            ' Reassigning Location runs this class's setter, which copies the position produced by
            ' the base move into the model port when it differs.
            Location = Location
        End Sub

        Public Overrides Sub Move(ByVal pointFrom As PointF, ByVal pointTo As PointF, ByVal manager As Edit.GlobalManager, Optional ByVal withUpdate As Boolean = True)
            MyBase.Move(pointFrom, pointTo, manager, withUpdate)
            ' As in the other overload, the reassignment brings the model port in line after the
            ' base move.
            Location = Location
        End Sub

        Protected Function GetFormatInputPort(ByVal manager As Edit.GlobalManager) As StringFormat
            Return manager.FormatManager(Edit.Enums.Formats.InputPort)
        End Function

        Protected Function GetFormatOutputPort(ByVal manager As Edit.GlobalManager) As StringFormat
            Return manager.FormatManager(Edit.Enums.Formats.OutputPort)
        End Function

        ''' <summary>
        ''' GetPort is bound to this function or to OutputPort in the constructor, and each returns
        ''' the first entry of the inherited list.
        ''' </summary>
        Public Function InputPort() As Ports.Port
            Return InputPorts.Item(0)
        End Function

        Public Function OutputPort() As Ports.Port
            Return OutputPorts.Item(0)
        End Function

        Protected Overrides Sub PaintOnBody(ByVal g As System.Drawing.Graphics, ByVal paintZoom As Boolean)
            MyBase.PaintOnBody(g, paintZoom)
            ' The port name is drawn only in normal painting, not in zoomed painting, inside the
            ' client area with the format chosen for the port type.
            If paintZoom = False Then
                Dim p As Ports.Port = GetPort.Invoke()
                Dim r As Rectangle = GetClientArea()

                Try
                    g.DrawString(p.ProgrammaticName, GlobalManager.FormatManager.Font(Edit.Enums.Fonts.Normal), GlobalManager.ColorManager.Brush(Edit.Enums.Colors.ShapeFore), r, GetFormat.Invoke(Me.GlobalManager))
                Catch ex As Exception
                    'Just catch in case something wrong can happen
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The event is raised again with this block as sender, so listeners see the block rather
        ''' than the port.
        ''' </summary>
        Private Sub m_LogicPort_PropertyChanged(sender As Object, e As Model.PropertyChangedEventArgs) Handles m_LogicPort.PropertyChanged
            OnPropertyChanged(Me, e)
        End Sub

        Private Sub m_Port_PropertyChanged(sender As Object, e As Model.PropertyChangedEventArgs) Handles m_Port.PropertyChanged
            OnPropertyChanged(Me, e)
        End Sub

        ''' <summary>
        ''' Delegate types for the format and port lookups that the constructor selects by port
        ''' type.
        ''' </summary>
        Protected Delegate Function FormatByType(ByVal manager As Edit.GlobalManager) As StringFormat
        Friend Delegate Function PortByType() As Ports.Port
    End Class
End Namespace
