Imports System.Reflection

Namespace Runtime

#Region " CustomizableMemberAttribute "

  ''' <summary>
  ''' Specifies that a member is customizable. Customizable members will take their exposed associated value. 
  ''' </summary>
  ''' <remarks></remarks>
  <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)> _
  Public Class CustomizableMemberAttribute : Inherits Attribute

#Region " Fields "

    Private m_CustomName As String

#End Region

#Region " Mehods "

    ''' <summary>
    ''' Gets the custom name of the member.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property CustomName() As String
      Get
        Return Me.m_CustomName
      End Get
    End Property

    ''' <summary>
    ''' Instantiates a CustomizableMemberAttribute that indicates that the name of the property is customizable.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      ' Nothing to do.
    End Sub

    ''' <summary>
    ''' Instantiates a CustomizableMemberAttribute that indicates that the member is customizable under a specific name.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal customName As String)
      m_CustomName = customName
    End Sub

#End Region

  End Class

#End Region

#Region " CustomizablePropertyManager "

  ''' <summary>
  ''' Helper class that manages properties that are customized in the application (ex: a welcome title that can be customizable by offering sub classing the Welcome form).
  ''' </summary>
  ''' <remarks></remarks>
  Public NotInheritable Class CustomizablePropertyManager

#Region " Fields "

    ''' <summary>
    ''' One store per process, shared by all types. The keys come from GetKey.
    ''' </summary>
    Private Shared _Values As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    ''' <summary>
    ''' The declaring type of each stored value, under the same keys.
    ''' </summary>
    Private Shared _Types As Dictionary(Of String, Type) = New Dictionary(Of String, Type)

    ''' <summary>
    ''' Images handed out to many controls at once: DisposeImage leaves them alone.
    ''' </summary>
    Private Shared _Images As HashSet(Of System.Drawing.Image) = New HashSet(Of System.Drawing.Image)

    Public Shared ReadOnly Property Values As Dictionary(Of String, Object)
      Get
        Return _Values
      End Get
    End Property

    Public Shared ReadOnly Property Types As Dictionary(Of String, Type)
      Get
        Return _Types
      End Get
    End Property

#End Region

#Region " Methods "

    Private Sub New()
      ' Nothing to do.
    End Sub

    ''' <summary>
    ''' Sets the initial value of a customizable property.
    ''' </summary>
    ''' <param name="type">The type of the class to customize.</param>
    ''' <param name="memberName">The name of the member.</param>
    ''' <param name="value">The value to assign.</param>
    ''' <remarks></remarks>
    Public Shared Sub AddPropertyValue(ByVal type As System.Type, ByVal memberName As String, ByVal value As Object)
      Dim key As String = GetKey(type, memberName)

      ' This replaces any existing value for the same type and member, so the last write wins.
      If _Values.ContainsKey(key) Then
        _Values.Remove(key)
      End If

      _Values.Add(key, value)
      _Types(key) = type
    End Sub

    ''' <summary>
    ''' T is both the declaring type used in the key and the result type. A missing entry gives T's
    ''' default, for example 0 for Integer.
    ''' </summary>
    Public Shared Function GetPropertyValue(Of T)(ByVal memberName As String) As T
      Return CType(GetPropertyValue(GetType(T), memberName, Nothing), T)
    End Function

    ''' <summary>
    ''' Gets the custom value of a member. If the member has not been set as customizable, the default value will be returned.
    ''' </summary>
    ''' <param name="type">The type that declares the member.</param>
    ''' <param name="memberName">The name of the member.</param>
    ''' <returns>Returns the custom value of a member.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetPropertyValue(ByVal type As Type, ByVal memberName As String) As Object
      Return GetPropertyValue(type, memberName, Nothing)
    End Function
    Public Shared Function GetPropertyValue(Of T)(ByVal type As Type, ByVal memberName As String) As T
      Return CType(GetPropertyValue(type, memberName, Nothing), T)
    End Function

    ''' <summary>
    ''' Gets the custom value of a member. If the member has not been set as customizable, the default value will be returned.
    ''' </summary>
    ''' <param name="type">The type that declares the member.</param>
    ''' <param name="memberName">The name of the member.</param>
    ''' <param name="defaultValue">The default value to return if the member is not customizable.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPropertyValue(ByVal type As Type, ByVal memberName As String, ByVal defaultValue As Object) As Object
      Dim value As Object = Nothing

      ' A stored Nothing counts as present and is returned as Nothing instead of the default.
      If Not _Values.TryGetValue(GetKey(type, memberName), value) Then
        value = defaultValue
      End If

      Return value
    End Function

    ''' <summary>
    ''' Indicates if the member is customizable.
    ''' </summary>
    ''' <param name="type">The type which declares the member.</param>
    ''' <param name="memberName">The name of the member.</param>
    ''' <returns>Returns true if the member is customizable (and thus has a custom value), false otherwise.</returns>
    ''' <remarks></remarks>
    Public Shared Function Exists(ByVal type As System.Type, ByVal memberName As String) As Boolean
      Return _Values.ContainsKey(GetKey(type, memberName))
    End Function

    ''' <summary>
    ''' Generates the key to give to the dictionary of custom values given a type and a member name.
    ''' </summary>
    ''' <param name="type">The type which declares the member.</param>
    ''' <param name="memberName">The name of the member</param>
    ''' <returns>Returns the key to give to the dictionary of custom values.</returns>
    ''' <remarks></remarks>
    Private Shared Function GetKey(ByVal type As System.Type, ByVal memberName As String) As String
      ' Keys ignore case. Type App.MainForm with member "Title" gives "app.mainform.title". Nested
      ' types keep the "+" from FullName.
      Return String.Concat(type.FullName, ".", memberName).ToLower()
    End Function

    ''' <summary>
    ''' Sets all CustomizableMemberAttributes of an object.
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetCustomizableProperties(ByVal obj As Object)
      ' GetProperty and GetField are invocation flags and do not narrow the result. The attribute
      ' is only allowed on properties and fields, so only those can match below.
      Dim members As MemberInfo() = obj.GetType().GetMembers(BindingFlags.GetProperty Or BindingFlags.GetField Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)

      For Each member As MemberInfo In members
        Dim atts() As Object = member.GetCustomAttributes(GetType(CustomizableMemberAttribute), True)

        If atts.Length > 0 Then
          Dim att As CustomizableMemberAttribute = DirectCast(atts(0), CustomizableMemberAttribute)

          Dim name As String = att.CustomName

          If String.IsNullOrEmpty(name) Then
            name = member.Name
          End If

          ' The lookup uses the runtime type of obj. A value registered for a base class does not
          ' apply to a derived instance.
          Dim value As Object = GetPropertyValue(obj.GetType(), name)

          ' Nothing means "leave the member unchanged", so a member cannot be customized to
          ' Nothing.
          If value IsNot Nothing Then
            If TypeOf member Is FieldInfo Then
              DirectCast(member, FieldInfo).SetValue(obj, value)
            Else
              ' The stored value must fit the member's type, or SetValue throws.
              DirectCast(member, PropertyInfo).SetValue(obj, value)
            End If
          End If
        End If
      Next
    End Sub

    Public Shared Sub InvokeMethod(ByVal name As String, ByVal value As Object, ByVal ParamArray params As Object())
      ' The runtime type of value is used, so value must not be Nothing.
      InvokeMethod(name, value.GetType(), value, params)
    End Sub

    Public Shared Sub InvokeMethod(ByVal name As String, ByVal type As Type, ByVal value As Object, ByVal ParamArray params As Object())
      ' The walk goes from type up through its base types, and the first customized type wins. It
      ' stops silently after Object when none is found.
      If Exists(type, name) Then
        ' The member is customized for the exact object type.
        Dim method As [Delegate] = DirectCast(GetPropertyValue(type, name), [Delegate])
        ' The delegate receives two arguments: the target object and the whole params array as one
        ' argument.
        method.DynamicInvoke(value, params)
      ElseIf Not type.BaseType Is Nothing Then
        InvokeMethod(name, type.BaseType, value, params)
      End If
    End Sub

    ''' <summary>
    ''' Disposes an image a control no longer shows, unless it is a customized value the manager
    ''' still hands out.
    ''' </summary>
    Public Shared Sub DisposeImage(ByVal image As System.Drawing.Image)
      If image IsNot Nothing AndAlso Not _Values.ContainsValue(image) AndAlso Not _Images.Contains(image) Then
        image.Dispose()
      End If
    End Sub

    Public Shared Sub DisposeImages(ByVal ParamArray images As System.Drawing.Image())
      For Each image As System.Drawing.Image In images
        DisposeImage(image)
      Next
    End Sub

    ''' <summary>
    ''' Registers an image shared by several controls, so that DisposeImage does not dispose it.
    ''' </summary>
    Public Shared Sub RegisterImage(ByVal image As System.Drawing.Image)
      If image IsNot Nothing Then
        _Images.Add(image)
      End If
    End Sub

    ''' <summary>
    ''' Forgets every customized value and registered image.
    ''' </summary>
    Public Shared Sub CleanUp()
      _Values.Clear()
      _Types.Clear()
      _Images.Clear()
    End Sub

#End Region

  End Class

#End Region

End Namespace
