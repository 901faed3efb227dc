' Pairs one SmartSenseValue with the set of module resources that use it, so a value shared by
' several modules is held once. Index passes on the wrapped value's index, or -1 when no value is
' held. The collection's AddValue fills Modules as each module registers the value.
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP.SmartSense.Compilation
    <ObjectXmlWriter(GetType(SmartSenseCompilationValueXmlWriter))> _
    Public Class SmartSenseCompilationValue
        Implements Braretix.Shared.ObjectWrite.IWritableObject

#Region "Attributes"
        Private m_Value As SmartSenseValue
#End Region  ' Attributes

#Region "Constructors"
        Public Sub New(ByVal value As SmartSenseValue)
            m_Value = value
        End Sub ' New
#End Region ' Constructors


#Region "Properties"
        Public ReadOnly Property Value() As SmartSenseValue
            Get
                Return m_Value
            End Get
        End Property ' Value

        Public ReadOnly Property Index() As Integer
            Get
                ' A Nothing value yields -1 instead of throwing, so callers can read Index without
                ' checking Value first.
                If Value IsNot Nothing Then
                    Return Value.Index
                Else
                    Return -1
                End If
            End Get
        End Property ' Index

        Public ReadOnly Property Modules() As HashSet(Of SmartSenseModuleResource)
            Get
                Return m_Modules
            End Get
        End Property
#End Region  ' Properties

#Region "Members"
        ''' <summary>
        ''' A HashSet, so registering the same module twice keeps one entry.
        ''' </summary>
        Private m_Modules As New HashSet(Of SmartSenseModuleResource)
#End Region ' Members
    End Class
End Namespace
