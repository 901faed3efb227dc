' Keeps the last value received for each output port and spreads it through the drawing. A
' repeated value with an unchanged format is dropped; any other value is cached, reported, and
' pushed along outgoing links into exported ports, tag pairs, watch monitors and conditional
' enable inputs. Reports go to the callback given at construction, but only for ports whose
' document is in the monitored list, so the cache also holds values for drawings nobody is
' watching. The event args and value classes only carry data, and the value class records the port
' format at the moment a value arrives.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Debug

    ''' <summary>
    ''' Manages the current values of the debug points in order to give the current value
    ''' of a given debug point or the value of all debug ports connected to one block.
    ''' It also dispatches the DebugPointReceived event.
    ''' </summary>
    Public Class DebuggerValueManager

        ''' <summary>
        ''' Keyed by port rather than by debug point; downstream ports reached by propagation share
        ''' the source port's DebugPointValue.
        ''' </summary>
        Private m_Cache As New Dictionary(Of IOutputPort, DebugPointValue)
        ''' <summary>
        ''' The list settings reject duplicate and null documents, so Contains checks in
        ''' NotifyValueChanged see each document at most once.
        ''' </summary>
        Private m_MonitoredDocuments As New Braretix.Shared.Collections.PowerList(Of IDrawingDocument) With {
            .AllowMultipleInstances = False,
            .AllowNullValues = False
        }
        Private m_EventCallback As Action(Of DebugPointReceivedEventArgs)

        Public ReadOnly Property MonitoredDocuments() As Braretix.Shared.Collections.PowerList(Of IDrawingDocument)
            Get
                Return Me.m_MonitoredDocuments
            End Get
        End Property

        Public Sub New(ByVal eventCallback As Action(Of DebugPointReceivedEventArgs))
            Me.m_EventCallback = eventCallback
        End Sub

        ''' <summary>
        ''' Two NaNs are compared explicitly because NaN never equals NaN and would otherwise be
        ''' resent on every message. For example, a cached 3.0 in format A drops a new 3.0 while the
        ''' port is still in format A, but lets it through once the port's format has changed.
        ''' </summary>
        Public Sub ManageDebugValueReceived(ByVal point As DebugPoint, ByVal value As Double)
            Dim pointValue As DebugPointValue = Nothing
            Dim propagateValue As Boolean = True

            Me.m_Cache.TryGetValue(point.Output, pointValue)
            If pointValue IsNot Nothing Then
                If pointValue.Format = point.Output.Format AndAlso Double.IsNaN(pointValue.NumericValue) AndAlso Double.IsNaN(value) Then
                    propagateValue = False
                ElseIf pointValue.Format = point.Output.Format AndAlso pointValue.NumericValue = value Then
                    propagateValue = False
                End If
            End If

            If propagateValue Then
                Me.PropagateValue(point.Output, New DebugPointValue(point, value))
            End If
        End Sub

        ''' <summary>
        ''' Caches and notifies before walking the links, then recurses for each port reached, so
        ''' every port on a chain gets the same value object.
        ''' </summary>
        Private Sub PropagateValue(output As IOutputPort, pointValue As DebugPointValue)
            Me.m_Cache(output) = pointValue

            NotifyValueChanged(output, pointValue)

            For Each outgoingLink In output.GetOutgoingLinks
                ' A value reaching a conditional block's enable port only sets IsEnabledInDebug
                ' and is not cached for that port; any nonzero value enables, including NaN.
                If TypeOf outgoingLink.ToPort.Block Is ConditionalBlock AndAlso outgoingLink.ToPort Is DirectCast(outgoingLink.ToPort.Block, ConditionalBlock).EnabledPort Then
                    DirectCast(outgoingLink.ToPort.Block, ConditionalBlock).IsEnabledInDebug = pointValue.NumericValue <> 0
                ElseIf TypeOf outgoingLink.ToPort Is ExportedOutputPort AndAlso Not TypeOf outgoingLink.ToPort.Block Is IPermanentOutputs Then
                    PropagateValue(outgoingLink.ToPort, pointValue)
                ElseIf TypeOf outgoingLink.ToPort Is ExportedInputPort Then
                    PropagateValue(outgoingLink.ToPort, pointValue)
                ElseIf TypeOf outgoingLink.ToPort.Block Is OutgoingTag Then
                    PropagateToOutgoingTag(output, outgoingLink.ToPort.Block, pointValue)
                ElseIf TypeOf outgoingLink.ToPort.Block Is Monitor AndAlso Not String.IsNullOrEmpty(CType(outgoingLink.ToPort.Block, Monitor).WatchVariableName) Then
                    UpdateWatchedMonitor(output, outgoingLink.ToPort.Block, pointValue)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each incoming tag paired with the outgoing tag takes the source port's format on its
        ''' first output before the value continues from there.
        ''' </summary>
        Private Sub PropagateToOutgoingTag(sourceOutput As IOutputPort, tag As OutgoingTag, pointValue As DebugPointValue)
            Dim incomingTags = tag.GetIncomingTags()
            For Each incomingTag In incomingTags
                incomingTag.OutputPorts(0).Format = sourceOutput.Format
                PropagateValue(incomingTag.OutputPorts(0), pointValue)
            Next
        End Sub

        ''' <summary>
        ''' The monitor receives the value narrowed to Single, together with the text formatted by
        ''' the originating debug point.
        ''' </summary>
        Private Sub UpdateWatchedMonitor(sourceOutput As IOutputPort, monitor As Monitor, pointValue As DebugPointValue)
            Dim formattedValue As String = pointValue.DebugPoint.GetFormattedValue(pointValue.NumericValue, False)
            monitor.SetMonitoredValue(CType(pointValue.NumericValue, Single), formattedValue)
        End Sub


        ''' <summary>
        ''' For an exported input port the block is itself the drawing, so the event is filtered by
        ''' that inner document instead of the block's parent document.
        ''' </summary>
        Public Sub NotifyValueChanged(output As IOutputPort, pointValue As DebugPointValue)
            Dim outputDoc As IDrawingDocument = output.Block.Document

            If TypeOf output Is ExportedInputPort Then
                outputDoc = DirectCast(output.Block, IDrawingDocument)
            End If

            If Me.m_MonitoredDocuments.Contains(outputDoc) Then
                Dim formattedValue As String = pointValue.DebugPoint.GetFormattedValue(pointValue.NumericValue, False)
                Dim eventArgs As New DebugPointReceivedEventArgs(pointValue.DebugPoint, output, pointValue.NumericValue, formattedValue)
                m_EventCallback.Invoke(eventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing for a port that has received no value since construction or the last
        ''' Reinitialize.
        ''' </summary>
        Public Function GetDebugPointValue(output As IOutputPort) As DebugPointValue
            Dim v As DebugPointValue = Nothing
            Me.m_Cache.TryGetValue(output, v)
            Return v
        End Function

        ''' <summary>
        ''' Removes the current value of all debug point and removes all monitors.
        ''' </summary>
        Public Sub Reinitialize()
            Me.m_Cache.Clear()
            Me.m_MonitoredDocuments.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' Carries both the port the value reached and the originating debug point, which differ after
    ''' propagation.
    ''' </summary>
    Public Class DebugPointReceivedEventArgs
        Inherits EventArgs

        Private m_Point As DebugPoint
        Private m_Output As IOutputPort
        Private m_FormattedValue As String
        Private m_NumericValue As Double

        Public ReadOnly Property Point() As DebugPoint
            Get
                Return Me.m_Point
            End Get
        End Property

        Public ReadOnly Property Output() As IOutputPort
            Get
                Return Me.m_Output
            End Get
        End Property

        Public ReadOnly Property FormattedValue() As String
            Get
                Return Me.m_FormattedValue
            End Get
        End Property

        Public ReadOnly Property NumericValue() As Double
            Get
                Return Me.m_NumericValue
            End Get
        End Property

        Public Sub New(point As DebugPoint, output As IOutputPort, numericValue As Double, formattedValue As String)
            Me.m_Point = point
            Me.m_Output = output
            Me.m_NumericValue = numericValue
            Me.m_FormattedValue = formattedValue
        End Sub
    End Class

    ''' <summary>
    ''' Snapshot of one received value with the format its port had at that moment, which
    ''' ManageDebugValueReceived compares to decide whether to resend.
    ''' </summary>
    Public Class DebugPointValue

        Private m_DebugPoint As DebugPoint
        Private m_NumericValue As Double
        Private m_Format As PortFormat

        Public ReadOnly Property DebugPoint() As DebugPoint
            Get
                Return Me.m_DebugPoint
            End Get
        End Property

        Public ReadOnly Property NumericValue() As Double
            Get
                Return Me.m_NumericValue
            End Get
        End Property

        Public ReadOnly Property Format() As PortFormat
            Get
                Return Me.m_Format
            End Get
        End Property


        Public Sub New(ByVal debugPoint As DebugPoint, ByVal numericValue As Double)
            Me.m_DebugPoint = debugPoint
            Me.m_NumericValue = numericValue

            ' Every time there is a debug value, it stores the current format
            ' of the calculation point. Format is change dynamically in the
            ' drawing document (a calculation can change the format of a
            ' calculation it is linked to)
            Me.m_Format = debugPoint.Output.Format
        End Sub
    End Class
End Namespace
