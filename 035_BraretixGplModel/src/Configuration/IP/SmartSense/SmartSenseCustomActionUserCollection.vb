#Region " Imports "

Imports Braretix.Shared.Collections
Imports Braretix.Shared.ExceptionHandling
Imports System.Xml.Serialization

#End Region

Namespace Configuration.IP.SmartSense
  ''' <summary>
  ''' Represents a collection of <see cref="ISmartSenseCustomActionUser"/>.
  ''' </summary>
  <Serializable>
  Public Class SmartSenseCustomActionUserCollection
    Inherits PowerList(Of ISmartSenseCustomActionUser)

#Region " Fields "

    ''' <summary>
    ''' This is a back-reference to the action that owns these users. It is set once in the
    ''' constructor and never changed here.
    ''' </summary>
    Private m_CustomAction As SmartSenseCustomAction

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets the <see cref="SmartSenseCustomAction"/> associated to this <see cref="SmartSenseCustomActionUserCollection"/>.
    ''' </summary>
    Public ReadOnly Property CustomAction As SmartSenseCustomAction
      Get
        Return m_CustomAction
      End Get
    End Property

#End Region

#Region " Construction/Destruction "

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New(customAction As SmartSenseCustomAction)
      MyBase.New()

      ' The owner is stored as passed. Nothing is checked here.
      Me.m_CustomAction = customAction
    End Sub

#End Region

  End Class


End Namespace
