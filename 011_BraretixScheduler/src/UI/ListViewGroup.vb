' A list view group tied to a ListViewGroupList: the constructor records the list as Owner and
' appends the group to it, and any BackColor change is reported to that list so it can run its
' registered reactions.
Imports Braretix.Scheduler.UI.Controls
Imports Braretix.Scheduler.Utils
Imports Infragistics.Win.UltraWinListView
Imports NLog

Namespace UI

    Public Class ListViewGroup

        Inherits UltraListViewGroup

#Region "Logik"

#Region "Owner"

#Region "Members"

        Private m_Owner As ListViewGroupList

#End Region

#Region "Properties"

        Public Property Owner As ListViewGroupList
            Get
                Return Me.m_Owner
            End Get
            Set(value As ListViewGroupList)
                Me.m_Owner = value
            End Set
        End Property

#End Region

#End Region

#Region "BackColor"

#Region "Properties"

        ''' <summary>
        ''' Overloads hides the base member by name, so only code holding a ListViewGroup reference
        ''' reaches this setter. The color lives in the base Appearance, and Owner is notified only
        ''' when the value differs.
        ''' </summary>
        Public Overloads Property BackColor As System.Drawing.Color
            Get
                Return MyBase.Appearance.BackColor
            End Get
            Set(value As System.Drawing.Color)

                If Not MyBase.Appearance.BackColor.Equals(value) Then

                    MyBase.Appearance.BackColor = value
                    Me.Owner.OnPropertyChanged("BackColor", Me)
                End If

            End Set
        End Property

#End Region

#End Region

#End Region

#Region "Constructors"

        Public Sub New(value As ListViewGroupList)
            Me.Owner = value
            value.Add(Me)
        End Sub

#End Region

    End Class

End Namespace
