' Reads BACnet object properties for a device and returns, for each one, either its value or an
' Error object, keyed by what the caller asked for. The public overloads all funnel into the
' ReadObjectProperties overload that takes ObjectPropertyReference values. That overload calls
' ReadMultipleProperties and, through it, the subclass's ReadPropertiesUsingMultipleRead, then
' rekeys the results to the caller's own reference instances. Depending on ThrowErrorMode, it may
' then throw a ReadPropertyException that holds all the results. The other overloads translate to
' and from those references, by BacnetProperty or by PropertyIdentifier.
Imports System.Collections.Generic
Imports System.Linq
Imports Braretix.Network.Data.Common.BacnetProtocol
Imports Braretix.Network.Data.Common.BacnetProtocol.v1.Application
Imports Braretix.Network.Data.Common.BacnetProtocol.v1.Application.Request
Imports Braretix.Network.Data.Common.BacnetProtocol.v1.Application.Response
Imports Braretix.Network.Data.Common.BacnetProtocol.v1.Network

Public MustInherit Class ReadPropertyHelper

    Public Property ThrowErrorMode() As ReadPropertyErrorMode
        Get
            Return m_ThrowErrorMode
        End Get
        Set(value As ReadPropertyErrorMode)
            m_ThrowErrorMode = value
        End Set
    End Property
    ''' <summary>
    ''' By default, failed reads come back as Error values in the result and nothing is thrown.
    ''' </summary>
    Private m_ThrowErrorMode As ReadPropertyErrorMode = ReadPropertyErrorMode.DoNotThrow

    Public Property NetworkTimeOut() As Integer
        Get
            Return m_NetworkTimeOut
        End Get
        Set(value As Integer)
            m_NetworkTimeOut = value
        End Set
    End Property
    Private m_NetworkTimeOut As Integer = -1

    ''' <summary>
    ''' Set once by the constructor for subclasses to use.
    ''' </summary>
    Protected Property Device() As IDevice

    Public Sub New(device As IDevice)
        Me.Device = device
    End Sub

    Public Function ReadObjectProperties(bacnetObject As StandardBacnetObject, ParamArray properties As PropertyIdentifier()) As Dictionary(Of PropertyIdentifier, Object)
        Return ReadObjectProperties(bacnetObject.ObjectIdentifier, properties)
    End Function

    ''' <summary>
    ''' Only properties whose owner is a StandardBacnetObject are read; all others are left out of
    ''' both the request and the result. When updatePropertyValue is True, each value that is not an
    ''' Error is also written back into its BacnetProperty.
    ''' </summary>
    Public Function ReadObjectProperties(updatePropertyValue As Boolean, ParamArray properties As BacnetProperty()) As Dictionary(Of BacnetProperty, Object)
        Dim properyiesToRead As New List(Of ObjectPropertyReference)()
        Dim propertyToRead As New Dictionary(Of ObjectPropertyReference, BacnetProperty)()

        For Each bacnetProp As BacnetProperty In properties
            If TypeOf bacnetProp.Owner Is StandardBacnetObject Then
                Dim stdObj As StandardBacnetObject = DirectCast(bacnetProp.Owner, StandardBacnetObject)
                Dim objectPropRef As New ObjectPropertyReference(stdObj.ObjectIdentifier, bacnetProp.PropertyIdentifier)
                ' If two properties produce references that compare equal, Add throws
                ' ArgumentException.
                propertyToRead.Add(objectPropRef, bacnetProp)
                properyiesToRead.Add(objectPropRef)
            End If
        Next

        Dim ReadResult As Dictionary(Of ObjectPropertyReference, Object) = ReadObjectProperties(properyiesToRead)

        Dim resultToReturn As New Dictionary(Of BacnetProperty, Object)()

        For Each pair As KeyValuePair(Of ObjectPropertyReference, Object) In ReadResult
            ' Looking up pair.Key works because the core overload returns the same reference
            ' instances built above; a second result for the same property is ignored.
            If resultToReturn.ContainsKey(propertyToRead(pair.Key)) Then
                Continue For
            Else
                resultToReturn.Add(propertyToRead(pair.Key), pair.Value)
                If updatePropertyValue AndAlso Not TypeOf pair.Value Is [Error] Then
                    propertyToRead(pair.Key).FastSetValue(pair.Value)
                End If
            End If
        Next

        Return resultToReturn
    End Function

    ''' <summary>
    ''' All properties belong to one object, so the result is keyed by property identifier alone,
    ''' and an identifier that appears twice in the results makes Add throw.
    ''' </summary>
    Public Function ReadObjectProperties(bacnetObjectIdentifier As ObjectIdentifier, ParamArray properties As PropertyIdentifier()) As Dictionary(Of PropertyIdentifier, Object)
        Dim propsToRead As New List(Of ObjectPropertyReference)()
        Dim resultToReturn As New Dictionary(Of PropertyIdentifier, Object)()


        For Each propId As PropertyIdentifier In properties
            propsToRead.Add(New ObjectPropertyReference(bacnetObjectIdentifier, propId))
        Next

        Dim RawResult As Dictionary(Of ObjectPropertyReference, Object) = ReadObjectProperties(propsToRead)

        For Each pair As KeyValuePair(Of ObjectPropertyReference, Object) In RawResult
            resultToReturn.Add(pair.Key.PropertyIdentifier, pair.Value)
        Next

        Return resultToReturn
    End Function

    Public Overridable Function ReadObjectProperties(properties As IEnumerable(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object)
        Dim Result As Dictionary(Of ObjectPropertyReference, Object) = ReadMultipleProperties(New List(Of ObjectPropertyReference)(properties))

        ' Maps each result key back to the first requested reference with the same object
        ' identifier, property identifier and array index, so callers can index the result with
        ' their own instances. For example, requesting R1 and R2 and getting back equal but
        ' distinct keys K1 and K2 yields a dictionary keyed by R1 and R2. A key that matches no
        ' request makes First throw InvalidOperationException, and properties is enumerated once
        ' for each result.
        Result = Result.ToDictionary(Function(kp) properties.First(Function(prop) (prop.ObjectIdentifier = kp.Key.ObjectIdentifier) And (prop.PropertyIdentifier = kp.Key.PropertyIdentifier) And (prop.PropertyArrayIndex = kp.Key.PropertyArrayIndex)), Function(kp) kp.Value)

        ' An empty result is never analyzed, because AnalyzeResults would treat it as all failed
        ' and throw.
        If Result.Count > 0 AndAlso (ThrowErrorMode <> ReadPropertyErrorMode.DoNotThrow) Then
            AnalyzeResults(Result)
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Rekeys results read elsewhere with the caller's references and checks them, as ReadObjectProperties does.
    ''' </summary>
    Protected Function GetAnalyzeResult(results As Dictionary(Of ObjectPropertyReference, Object), properties As IEnumerable(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object)
        results = results.ToDictionary(Function(kp) properties.First(Function(prop) (prop.ObjectIdentifier = kp.Key.ObjectIdentifier) And (prop.PropertyIdentifier = kp.Key.PropertyIdentifier) And (prop.PropertyArrayIndex = kp.Key.PropertyArrayIndex)), Function(kp) kp.Value)
        If results.Count > 0 AndAlso (ThrowErrorMode <> ReadPropertyErrorMode.DoNotThrow) Then
            AnalyzeResults(results)
        End If
        Return results
    End Function

    ''' <summary>
    ''' ErrorFound starts as True and the mode settles it. Under ThrowIfAnyFailed, the loop stops at
    ''' the first Error and throws; if there is no Error, the last value leaves ErrorFound False. In
    ''' other modes an Error is skipped and any value sets ErrorFound to False, and ThrowIfAllFailed
    ''' stops there, so it throws only when every entry is an Error. Example: {A: value, B: Error}
    ''' throws under ThrowIfAnyFailed but not under ThrowIfAllFailed.
    ''' </summary>
    Protected Sub AnalyzeResults(results As Dictionary(Of ObjectPropertyReference, Object))
        Dim ErrorFound As Boolean = True
        For Each kp As KeyValuePair(Of ObjectPropertyReference, Object) In results
            If TypeOf kp.Value Is [Error] Then
                If ThrowErrorMode = ReadPropertyErrorMode.ThrowIfAnyFailed Then
                    ErrorFound = True
                    Exit For
                Else
                    Continue For
                End If
            Else
                ErrorFound = False
                If ThrowErrorMode = ReadPropertyErrorMode.ThrowIfAllFailed Then
                    Exit For
                End If
            End If
        Next

        If ErrorFound Then
            Throw New ReadPropertyException("Error occured while reading the object properties.", Nothing, results)
        End If
    End Sub

    ''' <summary>
    ''' Overridable step between the public read and the subclass's read; the base version passes a
    ''' copy of the list to ReadPropertiesUsingMultipleRead.
    ''' </summary>
    Protected Overridable Function ReadMultipleProperties(properties As List(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object)
        Dim resultToReturn As Dictionary(Of ObjectPropertyReference, Object) = ReadPropertiesUsingMultipleRead(New List(Of ObjectPropertyReference)(properties))

        Return resultToReturn
    End Function


    ''' <summary>
    ''' Subclasses perform the actual read; each returned key must match a requested reference on
    ''' object identifier, property identifier and array index, or the rekeying in
    ''' ReadObjectProperties throws.
    ''' </summary>
    Protected MustOverride Function ReadPropertiesUsingMultipleRead(properties As List(Of ObjectPropertyReference)) As Dictionary(Of ObjectPropertyReference, Object)


End Class
