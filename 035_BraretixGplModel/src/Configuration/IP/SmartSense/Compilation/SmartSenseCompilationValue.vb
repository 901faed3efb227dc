' Supports XML output of SmartSense compilation values. The collection writer ranks
' SmartSenseCompilationValue entries by their value's Index, and
' SmartSenseCompilationValueRegister pairs a SmartSenseValue with a register index fixed at
' construction.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Layout
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP.SmartSense.Compilation

    '==================================================================================================

    Public Class SmartSenseCompilationValueCollectionXmlWriter : Inherits GenericCollectionXmlWriter(Of SmartSenseCompilationValue)

        Protected Overrides ReadOnly Property ComparisonPredicate As Comparison(Of SmartSenseCompilationValue)
            Get
                ' Compares by the wrapped value's Index. For example, 5 against 1 gives a positive
                ' result, so 1 ranks first.
                Return Function(item1 As SmartSenseCompilationValue, item2 As SmartSenseCompilationValue) item1.Value.Index.CompareTo(item2.Value.Index)
            End Get
        End Property

    End Class

    <ObjectXmlWriter(GetType(SmartSenseCompilationValueRegisterXmlWriter))>
    Public Class SmartSenseCompilationValueRegister : Implements IWritableObject

        ''' <summary>
        ''' Index used in the case where no specific register index (in the container script)
        ''' has been assigned to the given SmartSenseValue instance.
        ''' </summary>
        Public Const UnspecifiedRegisterIndex As Integer = -1


        Private m_Index As Integer

        Public ReadOnly Property Index As Integer
            Get
                Return m_Index
            End Get
        End Property

        Private m_Value As SmartSenseValue

        Public ReadOnly Property Value As SmartSenseValue
            Get
                Return m_Value
            End Get
        End Property

        ''' <summary>
        ''' Both fields are set only here and exposed read-only, so a register's index and value
        ''' never change afterwards. The index may be UnspecifiedRegisterIndex.
        ''' </summary>
        Public Sub New(index As Integer, value As SmartSenseValue)
            m_Index = index
            m_Value = value
        End Sub
    End Class
End Namespace
