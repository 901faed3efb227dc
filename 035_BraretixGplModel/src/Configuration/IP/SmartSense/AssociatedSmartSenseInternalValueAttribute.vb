' Defines a single-use attribute for fields or properties that carries one
' SmartSenseInternalValues value, fixed at construction and exposed read-only through
' InternalValueIndex.
Imports System
Imports Braretix

Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Represents an associated SmartSense parameter attribute.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
  Public Class AssociatedSmartSenseInternalValueAttribute

    Inherits Attribute
    ''' <summary>
    ''' Set only by the constructor; with no setter, the value never changes after the attribute is
    ''' built.
    ''' </summary>
    Private m_InternalValueIndex As SmartSenseInternalValues

    Public ReadOnly Property InternalValueIndex() As SmartSenseInternalValues
      Get
        Return Me.m_InternalValueIndex
      End Get
    End Property


    Public Sub New(ByVal internalValueIndex As SmartSenseInternalValues)
      Me.m_InternalValueIndex = internalValueIndex
    End Sub

  End Class

End Namespace
