' Holds the two ports of a link being formed, an owner and a target, and keeps both disabled while
' they are held. Each setter enables the port it replaces again and disables the new one.
' SetTarget picks a target from candidates that intersect Bounds. ExchangeOptimal first makes the
' input port the owner, then swaps in the candidate whose Top is nearest the opposite end.
Imports System.Drawing
Imports Braretix.Gpl.Graphics.Shapes.Ports

Namespace Shapes
    Public Class CouplingPortHolder(Of T As Shapes.Ports.Port)
        Private m_Owner As T
        Private m_Target As T

        Public Property Owner() As T
            Get
                Return m_Owner
            End Get
            Set(ByVal value As T)
                If Not m_Owner Is Nothing Then m_Owner.Enabled = True
                If Not value Is Nothing Then value.Enabled = False
                m_Owner = value
            End Set
        End Property

        Public Property Bounds() As Rectangle

        Public Property Target() As T
            Get
                Return m_Target
            End Get
            Set(ByVal value As T)
                If Not m_Target Is Nothing Then m_Target.Enabled = True
                If Not value Is Nothing Then value.Enabled = False
                m_Target = value
            End Set
        End Property

        Public Sub New(ByVal owner As T, ByVal bounds As Rectangle)
            Me.Owner = owner
            Me.Bounds = bounds
        End Sub

        ''' <summary>
        ''' Takes the first candidate, in list order, that intersects Bounds and can accept a link.
        ''' A candidate that already has links qualifies only when the owner is an input port.
        ''' </summary>
        Public Function SetTarget(ByVal items As List(Of T)) As Boolean
            For Each p In items
                If p.IntersectWith(Bounds) Then
                    If TargetMultipleLinkable() OrElse p.Links.Count = 0 Then
                        Target = p
                        Return True
                    End If
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' items must not be empty, because its first element decides the side. Output-port
        ''' candidates compete with Target and are measured against Owner.Top; other candidates are
        ''' measured against Target.Top. The replaced port is added back to items.
        ''' </summary>
        Public Function ExchangeOptimal(ByVal items As List(Of Ports.Port)) As Boolean
            Dim result As Shapes.Ports.Port = Nothing
            ResetByType()
            If TypeOf items(0) Is OutputPort Then
                result = GetExchangeOptimal(Owner.Top, Target, items)
            Else
                result = GetExchangeOptimal(Target.Top, Owner, items)
            End If
            If Not result Is Nothing Then
                items.Remove(result)
                If TypeOf result Is InputPort Then
                    items.Add(Owner)
                    Owner = DirectCast(result, T)
                Else
                    items.Add(Target)
                    Target = DirectCast(result, T)
                End If
                Return True
            Else : Return False
            End If
        End Function

        ''' <summary>
        ''' Trace with Owner A (output) and Target B: setting Owner to B enables A again, then
        ''' setting Target to A enables B again, so both are disabled once more afterwards.
        ''' </summary>
        Private Sub ResetByType()
            If Not TypeOf Owner Is Ports.InputPort Then
                Dim p As Ports.Port = Owner
                Owner = Target
                Target = DirectCast(p, T)
                Owner.Enabled = False
                Target.Enabled = False
            End If
        End Sub

        ''' <summary>
        ''' Returns an item only if it is strictly nearer than currentItem, so ties keep the current
        ''' one. Example: topValue 100, current Top 130 and item Tops 90 and 120 give distances 10
        ''' and 20, so the item at 90 wins.
        ''' </summary>
        Private Function GetExchangeOptimal(ByVal topValue As Integer, ByVal currentItem As Shapes.Ports.Port, ByVal items As List(Of Shapes.Ports.Port)) As Ports.Port
            Dim result As Shapes.Ports.Port = Nothing
            Dim val As Integer = Math.Abs(topValue - currentItem.Top)
            For Each item In items
                Dim cal As Integer = Math.Abs(topValue - item.Top)
                If val > cal Then
                    val = cal
                    result = item
                End If
            Next
            Return result
        End Function

        Public Function TargetMultipleLinkable() As Boolean
            Return (TypeOf Owner Is InputPort)
        End Function

    End Class
End Namespace
