' Walks a WinForms control tree to hand a bound object and an ErrorProvider down to
' IObjectBindableControl children, to collect their error state, to run Save, Cancel and
' RefreshValue on them, and to find PropertyEditor controls. Most walks treat a bindable child as
' a boundary: they act on it and do not descend into it. They rely on bindable containers such as
' ObjectPanel to call the same helper on their own children. Plain controls are descended into as
' if they were not there. Each walk filters bindable children by its own mix of InheritObject and
' ProgrammerVisible.
Imports Braretix.Shared.Tools

Public Class ObjectBindingHelper
    ''' <summary>
    ''' A bindable child with InheritObject False neither receives the object nor passes it on, so
    ''' its whole subtree keeps what it had. A child that accepts the object forwards it from its
    ''' own ObjectToBind setter.
    ''' </summary>
    Public Shared Sub DistributeObjectToChildren(ByVal fromParent As Control, ByVal objectToBind As Object)
        For Each childCtl As Control In fromParent.Controls
            Dim childObjCtl As IObjectBindableControl = TryCast(childCtl, IObjectBindableControl)
            If childObjCtl IsNot Nothing Then
                If childObjCtl.InheritObject Then
                    childObjCtl.ObjectToBind = objectToBind
                End If
            Else
                DistributeObjectToChildren(childCtl, objectToBind)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike the object walk, every bindable child receives the provider whatever its
    ''' InheritObject value.
    ''' </summary>
    Public Shared Sub DistributeErrorProviderToChildren(ByVal fromParent As Control, ByVal errorProvider As ErrorProvider)
        For Each childCtl As Control In fromParent.Controls
            Dim childObjCtl As IObjectBindableControl = TryCast(childCtl, IObjectBindableControl)
            If childObjCtl IsNot Nothing Then
                childObjCtl.ErrorProvider = errorProvider
            Else
                DistributeErrorProviderToChildren(childCtl, errorProvider)
            End If
        Next
    End Sub

    Public Shared Function IsChildInError(ByVal fromParent As Control) As Boolean
        ' Nothing assigned to a Boolean is False, so a parent with no children reports no error.
        Dim inError As Boolean = Nothing
        For Each childCtrl As Control In fromParent.Controls
            Dim childObjCtrl As IObjectBindableControl = TryCast(childCtrl, IObjectBindableControl)
            If childObjCtrl IsNot Nothing Then
                If childObjCtrl.ProgrammerVisible Then
                    ' Or, rather than OrElse, evaluates IsInError on every visible child even
                    ' after an error has been found. Hidden bindable children and everything under
                    ' them are not counted.
                    inError = inError Or childObjCtrl.IsInError
                End If
            Else
                inError = inError Or IsChildInError(childCtrl)
            End If
        Next
        Return inError
    End Function

    Public Shared Sub Save(ByVal fromParent As Control)
        For Each childCtl As Control In fromParent.Controls
            Dim childObjCtl As IObjectBindableControl = TryCast(childCtl, IObjectBindableControl)
            If childObjCtl IsNot Nothing Then
                ' Both flags must be True; a hidden child, or one keeping its own object, is
                ' skipped together with its subtree.
                If childObjCtl.ProgrammerVisible AndAlso childObjCtl.InheritObject Then
                    childObjCtl.Save()
                End If
            Else
                Save(childCtl)
            End If
        Next
    End Sub

    Public Shared Sub Cancel(ByVal fromParent As Control)
        For Each childCtl As Control In fromParent.Controls
            Dim childObjCtl As IObjectBindableControl = TryCast(childCtl, IObjectBindableControl)
            If childObjCtl IsNot Nothing Then
                ' The filter matches Save, so Cancel reaches exactly the controls a Save would.
                If childObjCtl.ProgrammerVisible AndAlso childObjCtl.InheritObject Then
                    childObjCtl.Cancel()
                End If
            Else
                Cancel(childCtl)
            End If
        Next
    End Sub

    Public Shared Sub RefreshValue(ByVal fromParent As Control)
        For Each childCtrl As Control In fromParent.Controls
            Dim childObjCtrl As IObjectBindableControl = TryCast(childCtrl, IObjectBindableControl)
            If childObjCtrl IsNot Nothing Then
                ' Every bindable child is refreshed, regardless of visibility or InheritObject.
                childObjCtrl.RefreshValue()
            Else
                RefreshValue(childCtrl)
            End If
        Next
    End Sub

    Public Shared Sub SetProgrammerVisibleUsingControlVisibility(ByVal fromParent As Control)
        For Each childCtrl As Control In fromParent.Controls
            Dim objCtrl As IObjectBindableControl = TryCast(childCtrl, IObjectBindableControl)
            If objCtrl IsNot Nothing Then
                ' Passing False copies the current Visible value into the flag without setting
                ' Visible again.
                objCtrl.SetProgrammerVisible(CType(objCtrl, Control).Visible, False)
            End If
            ' Unlike the other walks, this one also descends into bindable children, so controls
            ' at every depth are processed.
            SetProgrammerVisibleUsingControlVisibility(childCtrl)
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search in Controls order that stops at the first match and returns Nothing if
    ''' none is found. A bindable container that reports an error is returned itself, not the field
    ''' inside it.
    ''' </summary>
    Public Shared Function GetFirstControlInError(ByVal fromParent As Control, ByVal activate As Boolean) As Control
        Dim foundCtrl As Control = Nothing
        For Each childCtrl As Control In fromParent.Controls
            Dim objCtrl As IObjectBindableControl = TryCast(childCtrl, IObjectBindableControl)
            If objCtrl IsNot Nothing AndAlso objCtrl.ProgrammerVisible AndAlso objCtrl.IsInError Then
                foundCtrl = CType(objCtrl, Control)

                If activate AndAlso foundCtrl IsNot Nothing Then
                    Dim checkingCtrl As Control = foundCtrl
                    ' Climbs every ancestor and selects each enclosing TabPage in its TabControl,
                    ' so the control is shown before Focus runs. The loop ends once Parent is
                    ' Nothing, which is not a TabPage.
                    Do While checkingCtrl IsNot Nothing
                        checkingCtrl = checkingCtrl.Parent
                        If TypeOf checkingCtrl Is TabPage Then
                            CType(checkingCtrl.Parent, TabControl).SelectedTab = CType(checkingCtrl, TabPage)
                        End If
                    Loop
                    foundCtrl.Focus()
                End If
            Else
                ' This branch also runs for bindable children that are hidden or not in error, so
                ' their own children are searched too.
                foundCtrl = GetFirstControlInError(childCtrl, activate)
            End If
            If foundCtrl IsNot Nothing Then
                Exit For
            End If
        Next
        Return foundCtrl
    End Function


    ''' <summary>
    ''' The properties bound to the property editors under a control, in control order; with
    ''' recurseThroughChildControls, at any depth.
    ''' </summary>
    Public Shared Function GetPropertiesFromEditorControl(ByVal fromParent As Control, ByVal recurseThroughChildControls As Boolean) As List(Of Braretix.Shared.Properties.ObjectProperty)
        Dim result As New List(Of Braretix.Shared.Properties.ObjectProperty)
        If fromParent Is Nothing Then Return result
        For Each childCtrl As Control In fromParent.Controls
            If TypeOf childCtrl Is PropertyEditor AndAlso CType(childCtrl, PropertyEditor).BoundProperty IsNot Nothing Then
                result.Add(CType(childCtrl, PropertyEditor).BoundProperty)
            End If
            If recurseThroughChildControls Then
                ' Recursion follows the child's own entry, so an editor's property comes before
                ' those of editors nested in it. A property bound by two editors appears twice.
                result.AddRange(GetPropertiesFromEditorControl(childCtrl, True))
            End If
        Next
        Return result
    End Function

    Public Shared Function FindPropertyEditorControl(ByVal fromParent As Control, ByVal prop As Braretix.Shared.Properties.ObjectProperty) As PropertyEditor
        Return FindPropertyEditorControl(fromParent, prop, True)
    End Function

    ''' <summary>
    ''' Matches by reference identity of the bound property. Each child is tested before its
    ''' descendants, and its whole subtree is searched before the next sibling. With prop Nothing,
    ''' the first editor that has no bound property is returned.
    ''' </summary>
    Public Shared Function FindPropertyEditorControl(ByVal fromParent As Control, ByVal prop As Braretix.Shared.Properties.ObjectProperty, ByVal recurseThroughChildControls As Boolean) As PropertyEditor
        For Each childCtrl As Control In fromParent.Controls
            If TypeOf childCtrl Is PropertyEditor Then
                Dim childPropertyEditor As PropertyEditor = CType(childCtrl, PropertyEditor)
                If childPropertyEditor.BoundProperty Is prop Then
                    Return childPropertyEditor
                End If
            End If
            If recurseThroughChildControls Then
                Dim ctrl As PropertyEditor = FindPropertyEditorControl(childCtrl, prop)
                If ctrl IsNot Nothing Then
                    Return ctrl
                End If
            End If
        Next

        Return Nothing

    End Function

    Public Shared Function FindPropertyValueEditorControl(ByVal fromParent As Control, ByVal propertyValue As Object) As PropertyEditor
        Return FindPropertyValueEditorControl(fromParent, propertyValue, True)
    End Function

    ''' <summary>
    ''' Value is compared by reference, so an equal but distinct object does not match, nor does a
    ''' separately boxed value type. Nothing matches the first editor whose bound property holds
    ''' Nothing.
    ''' </summary>
    Public Shared Function FindPropertyValueEditorControl(ByVal fromParent As Control, ByVal propertyValue As Object, ByVal recurseThroughChildControls As Boolean) As PropertyEditor
        For Each childCtrl As Control In fromParent.Controls
            If TypeOf childCtrl Is PropertyEditor Then
                Dim childPropertyEditor As PropertyEditor = CType(childCtrl, PropertyEditor)
                If childPropertyEditor.BoundProperty IsNot Nothing AndAlso childPropertyEditor.BoundProperty.Value Is propertyValue Then
                    Return childPropertyEditor
                End If
            End If
            If recurseThroughChildControls Then
                Dim ctrl As PropertyEditor = FindPropertyValueEditorControl(childCtrl, propertyValue)
                If ctrl IsNot Nothing Then
                    Return ctrl
                End If
            End If
        Next

        Return Nothing

    End Function


End Class
