' Snapshot of a model object's XML, kept so later text can be compared with it to detect changes.
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.UI.Enums

Namespace UI.Items
    Public Class ListItem


        Private m_Index As Integer
        Private m_Type As ControlType
        Private m_Xml As String
        Private m_Name As String
        Property Name As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property
        Property Index As Integer
            Get
                Return m_Index
            End Get
            Protected Set(ByVal value As Integer)
                m_Index = value
            End Set
        End Property
        Property Type As ControlType
            Get
                Return m_Type
            End Get
            Protected Set(ByVal value As ControlType)
                m_Type = value
            End Set
        End Property

        Property Xml As String
            Get
                Return m_Xml
            End Get
            Set(ByVal value As String)
                m_Xml = value
            End Set
        End Property


        ''' <summary>
        ''' With withVersion, the snapshot is the platform's current XML for the database file
        ''' rather than the object's own ToXml output. Name always holds the file name, not the
        ''' object's name.
        ''' </summary>
        Public Sub New(owner As ISchedulerBinaryObject, databaseFileName As String, withVersion As Boolean)
            Me.Type = owner.ObjectType
            Index = owner.Index

            If withVersion Then
                Me.Xml = SchedulerApplication.Instance.PlatForm.GetCurrentXml(databaseFileName)
            Else
                Me.Xml = owner.ToXml(withVersion)
            End If
            Me.Name = databaseFileName
        End Sub

        ''' <summary>
        ''' Reports a change whenever the given XML text differs from the snapshot taken at
        ''' construction. The snapshot itself is never updated.
        ''' </summary>
        Public Function IsDataChanged(value As String) As Boolean
            Return value <> Me.Xml
        End Function

    End Class
End Namespace
