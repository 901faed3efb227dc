' Rule that copies a value onto a property of each object in its parent's output, optionally
' scaling and offsetting it first. The source is either a query path from the object or, in fixed
' mode, the literal "from" text. The target is the last segment of the "to" path, set on the
' object that the preceding segments reach. The value is converted to the property's type before
' it is assigned.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Rules

Namespace Rules

Public Class ObjectCopyRule
    Inherits Rule

    Private m_FromPath As String
    Private m_ToPath As String
    Private m_FixedValue As Boolean
    Private m_ScaleFactor As Double
    Private m_Offset As Double

    Public Property FromPath As String
        Get
            Return m_FromPath
        End Get
        Set(value As String)
            m_FromPath = value
        End Set
    End Property

    Public Property ToPath As String
        Get
            Return m_ToPath
        End Get
        Set(value As String)
            m_ToPath = value
        End Set
    End Property

    Public Property FixedValue As Boolean
        Get
            Return m_FixedValue
        End Get
        Set(value As Boolean)
            m_FixedValue = value
        End Set
    End Property

    Public Property ScaleFactor As Double
        Get
            Return m_ScaleFactor
        End Get
        Set(value As Double)
            m_ScaleFactor = value
        End Set
    End Property

    Public Property Offset As Double
        Get
            Return m_Offset
        End Get
        Set(value As Double)
            m_Offset = value
        End Set
    End Property

    Public Sub New(manager As RuleManager)
        MyBase.New(manager)
    End Sub

    Public Sub New(manager As RuleManager, xmlNode As XmlNode)
        MyBase.New(manager, xmlNode)
        ' The "fixed" attribute is matched against "true" ignoring case; any other text, or a
        ' missing attribute, means path mode.
        m_FixedValue = String.Equals(XmlTools.GetAttributeValue("fixed", xmlNode, "false"), "true", StringComparison.InvariantCultureIgnoreCase)
        m_FromPath = XmlTools.GetAttributeValue("from", xmlNode)
        m_ToPath = XmlTools.GetAttributeValue("to", xmlNode)
        Dim strvalue As String = XmlTools.GetAttributeValue("scale", xmlNode, 0.0)
        ' Scale and offset are parsed with invariant culture. A value of 0, which is also what a
        ' missing attribute gives, means that step is skipped.
        m_ScaleFactor = Double.Parse(strvalue, System.Globalization.CultureInfo.InvariantCulture)
        strvalue = XmlTools.GetAttributeValue("offset", xmlNode, 0.0)
        m_Offset = Double.Parse(strvalue, System.Globalization.CultureInfo.InvariantCulture)
    End Sub

    Protected Overrides Function InternalRun(context As RuleContext, parentOutput As RuleOutput) As RuleOutput
        If Not TypeOf parentOutput Is IObjectListProvider Then
            Throw New InvalidOperationException("The ObjectCopy rule can only be used under parent rule providing an output that implements IObjectListProvider.")
        End If
        Dim parentpath As String
        ' The target path is split once before the loop at its last "/". "Size/Width" gives parent
        ' path "Size" and property "Width", while "Width" alone gives an empty parent path, so the
        ' property is set on the listed object itself.
        Dim i As Integer = ToPath.LastIndexOf("/")
        Dim propname As String
        If i = -1 Then
            parentpath = String.Empty
            propname = ToPath
        Else
            parentpath = ToPath.Remove(i)
            propname = ToPath.Substring(i + 1)
        End If
        For Each obj As Object In CType(parentOutput, IObjectListProvider).GetObjectList
            If Not EvaluateConditionOnObject(obj, ObjectCondition) Then
                Continue For
            End If
            Dim value As Object
            ' In fixed mode the from attribute text is itself the value, not a path.
            If FixedValue Then
                value = FromPath
            Else
                value = ObjectTools.GetObjectFromQuery(obj, FromPath)
            End If
            ' Scaling comes before the offset, and the arithmetic is late-bound on Object. A
            ' source value of 10 with scale 2 and offset 5 gives 10 * 2 + 5 = 25.
            If Not ScaleFactor = 0 Then
                value *= ScaleFactor
            End If
            If Not Offset = 0 Then
                value += Offset
            End If
            Dim otarget As Object
            If String.IsNullOrEmpty(parentpath) Then
                otarget = obj
            Else
                otarget = ObjectTools.GetObjectFromQuery(obj, parentpath)
            End If
            Dim pitarget As Reflection.PropertyInfo = Nothing
            Try
                pitarget = otarget.GetType.GetProperty(propname)
            Catch ex As Reflection.AmbiguousMatchException
                ' GetProperty throws AmbiguousMatchException when more than one property has this
                ' name, for example one hidden by a derived type. The retry asks for the property
                ' whose type is Object.
                pitarget = otarget.GetType.GetProperty(propname, GetType(Object))
            End Try
            ' Convert.ChangeType brings the value to the property's declared type, for example a
            ' Double result onto an Int32 property or fixed text onto a Boolean.
            value = Convert.ChangeType(value, pitarget.PropertyType)
            pitarget.SetValue(otarget, value, Nothing)
        Next
        Return New RuleOutput(Me, parentOutput)
    End Function

End Class

End Namespace
