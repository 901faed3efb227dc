' Opens a design-time CollectionEditor on a list for one named property of an object. Show first
' finds the grid item for that property: GetGridItem loads PropertyObject into a PropertyGrid,
' climbs from the selected item to the root and hands the root to FindGridItem, which searches the
' tree by label. The found item then goes to the editor together with Items. When no grid was
' supplied, one is created on first access.
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.Model.Data
Imports System.ComponentModel.Design

Imports Braretix.Scheduler.Model.Enums
Imports System.Windows.Forms
Imports NLog

Namespace UI

    Public Class CollectionEditorStartor(Of T)

#Region "Properties"

#Region "Logger"

#Region "Members"

        Private _Logger As NLog.Logger

#End Region

#Region "Properties"

        Protected Property Logger As NLog.Logger
            Get
                Return _Logger
            End Get
            Set(value As Logger)
                _Logger = value
            End Set
        End Property

#End Region

#End Region

#Region "ProppertyGrid"

#Region "Members"

        Private m_ProppertyGrid As PropertyGrid

#End Region

#Region "CollectionEditor"

        ''' <summary>
        ''' Creates a standalone grid on first read, so the constructor may receive Nothing; here
        ''' the grid serves only to build the item tree for PropertyObject.
        ''' </summary>
        Public Property ProppertyGrid As PropertyGrid
            Get
                If Me.m_ProppertyGrid Is Nothing Then
                    Me.m_ProppertyGrid = Me.LoadPropertyGrid()
                End If

                Return Me.m_ProppertyGrid
            End Get
            Protected Set(value As PropertyGrid)
                Me.m_ProppertyGrid = value
            End Set
        End Property

#End Region

#End Region

#Region "CollectionEditor"

#Region "Members"

        Private m_CollectionEditor As CollectionEditor

#End Region

#Region "Properties"

        Public Property CollectionEditor As CollectionEditor
            Get
                Return Me.m_CollectionEditor
            End Get
            Protected Set(value As CollectionEditor)
                Me.m_CollectionEditor = value
            End Set
        End Property

#End Region

#End Region

#Region "PropertyObject"

#Region "Members"

        Private m_PropertyObject As Object

#End Region

#Region "Properties"

        Public Property PropertyObject As Object
            Get
                Return Me.m_PropertyObject
            End Get
            Set(value As Object)
                Me.m_PropertyObject = value
            End Set
        End Property

#End Region

#End Region

#Region "PropertyDisplayName"

#Region "Members"

        Private m_PropertyDisplayName As String

#End Region

#Region "Properties"

        Public Property PropertyDisplayName As String
            Get
                Return Me.m_PropertyDisplayName
            End Get
            Set(value As String)
                Me.m_PropertyDisplayName = value
            End Set
        End Property

#End Region

#End Region

#Region "Items"

#Region "Members"

        Private m_Items As IList(Of T)

#End Region

#Region "Properties"

        Public Property Items As IList(Of T)
            Get
                Return Me.m_Items
            End Get
            Protected Set(value As IList(Of T))
                Me.m_Items = value
            End Set
        End Property

#End Region

#End Region

#End Region

#Region "Constructors"

        Public Sub New(value As PropertyGrid, propertyObject As Object, propertyDisplayName As String, collectionEditor As CollectionEditor, list As IList(Of T))
            Me.Logger = LogManager.GetLogger(Utils.LoggerNameProvider.Model)

            Me.ProppertyGrid = value
            Me.PropertyObject = propertyObject
            Me.PropertyDisplayName = propertyDisplayName
            Me.CollectionEditor = collectionEditor
            ' Assigned through the field because the setter is protected; the caller's list
            ' reference itself is kept.
            Me.m_Items = list
        End Sub

#End Region

#Region "Methodes"

        Private Function LoadPropertyGrid() As PropertyGrid
            Return New PropertyGrid()
        End Function

        ''' <summary>
        ''' Climbing to the root matters because SelectedGridItem can be any entry, and the search
        ''' must start at the top to reach every property. If no item is selected or anything else
        ''' fails, the error is logged and Nothing is returned, which Show still passes on to the
        ''' editor.
        ''' </summary>
        Private Function GetGridItem() As GridItem
            Me.ProppertyGrid.SelectedObject = Me.PropertyObject
            Dim tmp As GridItem

            Try
                tmp = Me.ProppertyGrid.SelectedGridItem

                While tmp.Parent IsNot Nothing
                    tmp = tmp.Parent
                End While

                Return Me.FindGridItem(tmp, Me.PropertyDisplayName)

            Catch ex As Exception
                Me.Logger.Error("", ex)
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Depth-first, pre-order search using case-sensitive String.Equals on labels; the first
        ''' match wins, so if a category and a property both carry the searched name, whichever
        ''' comes first in the tree is returned. Returns Nothing when no label matches.
        ''' </summary>
        Private Function FindGridItem(value As GridItem, ByVal name As String) As GridItem

            If value.Label.Equals(name) Then
                Return value
            Else
                For Each item As GridItem In value.GridItems
                    Dim tmp As GridItem = Me.FindGridItem(item, name)

                    If tmp IsNot Nothing Then
                        Return tmp
                    End If
                Next
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Hands the found grid item to the editor both as its context and as its service provider,
        ''' with Items as the value to edit, and converts the editor's result to a DialogResult.
        ''' </summary>
        Public Function Show() As DialogResult
            Dim gridItem As GridItem = Me.GetGridItem()
            Return CType(Me.CollectionEditor.EditValue(gridItem, gridItem, Items), DialogResult)
        End Function

#End Region

    End Class

End Namespace
