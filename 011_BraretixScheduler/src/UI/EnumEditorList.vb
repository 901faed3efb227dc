' A list of EnumEditorItem that owns its items and coordinates changes among them. When an item is
' inserted, the list becomes its Owner and, if the item has no name, assigns the lowest unused
' positive index and a unique "New Member n" name. Item setters call back into OnPropertyChanged,
' which runs each registered PropertyInfoBase whose IsConcerned accepts the property name. Manual
' keeps handler actions that change other items from starting a nested round.
Imports System.Collections.Generic
Imports System.Linq
Imports Braretix.Scheduler.UI.Controls
Imports Braretix.Shared.Collections
Imports NLog
Imports Braretix.Scheduler.Utils

Namespace UI
Public Class EnumEditorList
  Inherits PowerList(Of EnumEditorItem)
  Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Model)

  'Make sure we do not rise our event in a infinite loop
  Public Property Manual As Boolean

  ''' <summary>
  ''' Created on first read, so the constructor can add to it through the property.
  ''' </summary>
  Private m_PropertyGroupeInfos As List(Of PropertyInfoBase)
  Public ReadOnly Property PropertyGroupeInfos As List(Of Controls.PropertyInfoBase)
    Get
      If (m_PropertyGroupeInfos Is Nothing) Then
        m_PropertyGroupeInfos = New List(Of Controls.PropertyInfoBase)()
      End If
      Return m_PropertyGroupeInfos
    End Get
  End Property

  Public Property Application As SchedulerApplication
    Get
      Return m_Application
    End Get
    Protected Set(ByVal value As SchedulerApplication)
      m_Application = value
    End Set
  End Property

  Private m_Application As SchedulerApplication

  Public Property EnumName As String
    Get
      Return m_EnumName
    End Get
    Set(ByVal value As String)
      m_EnumName = value
    End Set
  End Property

  Private m_EnumName As String = "New Enum"

  Public Sub New()
    ' Registers the handlers that OnPropertyChanged consults: one keyed to the items' Default
    ' property and one to EnumName.
    PropertyGroupeInfos.Add(New PropertyGroupStateInfo(Of Boolean, EnumEditorList, EnumEditorItem)(Me, NameOf(EnumEditorItem.Default), True, False))
    PropertyGroupeInfos.Add(New PropertyGroupDisplayInfo(Of String, EnumEditorList, EnumEditorItem)(Me, NameOf(EnumName)))
  End Sub

  Public Sub OnPropertyChanged(ByVal name As String, ByVal value As EnumEditorItem)
    ' A notification arriving while Manual is True is dropped, not queued. Manual is public, so
    ' outside code can also suppress notifications by setting it.
    If Not Manual Then
      Manual = True
      Try
        For Each a As PropertyInfoBase In PropertyGroupeInfos
          If a.IsConcerned(name) Then
            a.Action(Me, value)
          End If
        Next
      Catch ex As Exception
        ' The first failing handler ends the loop for this change, and the exception is logged
        ' without being rethrown. Manual is cleared after the Try, so later changes are still
        ' processed.
        Logger.Error("", ex)
      End Try
      Manual = False
    End If
  End Sub

  Private Sub EnumEditorList_Inserted(sender As Object, e As PowerListEventArgs(Of EnumEditorItem)) Handles Me.Inserted
    ' Owner is assigned before InitializeElement so that the property changes made there are
    ' forwarded to this list.
    e.Element.Owner = Me
    If String.IsNullOrEmpty(e.Element.Name) Then
      InitializeElement(e.Element)
    End If
  End Sub

  ''' <summary>
  ''' Counts up from 1 past every index already in the list, then from that number past every used
  ''' "New Member" name. Example: indexes 1, 2 and 4 give num 3; if "New Member 3" exists, q becomes
  ''' 4, so the item gets Index 3, NumericValue 3 and name "New Member 4".
  ''' </summary>
  Private Sub InitializeElement(ByVal e As EnumEditorItem)
    Dim num As Integer = 1
    Dim list As List(Of Integer) = New List(Of Integer)()
    Dim li As List(Of String) = New List(Of String)()

    For Each bi As EnumEditorItem In Me
      list.Add(bi.Index)
      li.Add(bi.Name)
    Next

    While list.Contains(num)
      num += 1
    End While
    Dim q As Integer = num

    While li.Contains("New Member " & q)
      q += 1
    End While

    e.Index = num
    e.NumericValue = e.Index
    e.Name = "New Member " & q
    e.DisplayName = "New Member " & q
  End Sub

End Class
End Namespace
