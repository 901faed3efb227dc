' Checks that one numeric object property does not exceed another, acting as a validator for
' related properties. The constructors only store the two properties, the equality rule and an
' optional enabling callback, and nothing is read or checked until Validate is called. Validate
' asks the callback, then hands the stored settings to a shared routine that converts both
' property values to Double and compares them. Failures are reported by throwing an
' ArgumentException or ArgumentNullException instead of returning a result, so callers must catch
' to learn why validation failed.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic


Namespace Properties

    Public Class MinMaxPropertiesValidator : Implements IRelatedPropertiesValidator

        Public ReadOnly Property MinimumProperty As ObjectProperty
            Get
                Return m_MinimumProperty
            End Get
        End Property

        Public ReadOnly Property MaximumProperty As ObjectProperty
            Get
                Return m_MaximumProperty
            End Get
        End Property

        Public ReadOnly Property AllowEqual As Boolean
            Get
                Return m_AllowEqual
            End Get
        End Property

        Public ReadOnly Property ValidationEnabledCallback As Func(Of Boolean)
            Get
                Return m_ValidationEnabledCallback
            End Get
        End Property

        ''' <summary>
        ''' Defaults to a strict comparison that is always enabled.
        ''' </summary>
        Public Sub New(minimumProperty As ObjectProperty, maximumProperty As ObjectProperty)
            Me.New(minimumProperty, maximumProperty, False, Nothing)
        End Sub

        Public Sub New(minimumProperty As ObjectProperty, maximumProperty As ObjectProperty, validationEnabledCallback As Func(Of Boolean))
            Me.New(minimumProperty, maximumProperty, False, validationEnabledCallback)
        End Sub

        Public Sub New(minimumProperty As ObjectProperty, maximumProperty As ObjectProperty, allowEqual As Boolean)
            Me.New(minimumProperty, maximumProperty, allowEqual, Nothing)
        End Sub

        ''' <summary>
        ''' The other constructors all chain here, and the arguments are stored as given with no
        ''' null checks, so an invalid pair only surfaces when Validate runs.
        ''' </summary>
        Public Sub New(minimumProperty As ObjectProperty, maximumProperty As ObjectProperty, allowEqual As Boolean, validationEnabledCallback As Func(Of Boolean))
            Me.m_MinimumProperty = minimumProperty
            Me.m_MaximumProperty = maximumProperty
            Me.m_AllowEqual = allowEqual
            Me.m_ValidationEnabledCallback = validationEnabledCallback

        End Sub

        Public Function GetRelatedProperties() As List(Of ObjectProperty) Implements IRelatedPropertiesValidator.GetRelatedProperties
            ' Minimum comes first, then maximum; a new list is built on each call.
            Return {m_MinimumProperty, m_MaximumProperty}.ToList()
        End Function

        Public Sub Validate() Implements IRelatedPropertiesValidator.Validate
            ' A missing callback means the check always runs; otherwise the callback is asked
            ' again on every call, so the switch can change between validations.
            If m_ValidationEnabledCallback Is Nothing OrElse m_ValidationEnabledCallback() = True Then
                ' The property values are read at this point, not at construction, so any edits
                ' made to them after the validator is built are what get compared.
                Validate(MinimumProperty, MaximumProperty, AllowEqual)
            End If
        End Sub

        ''' <summary>
        ''' Shared, so it depends only on its arguments, and the instance Validate is its only
        ''' caller here.
        ''' </summary>
        Private Shared Sub Validate(minimumProperty As ObjectProperty, maximumProperty As ObjectProperty, allowEqual As Boolean)
            ' Null properties are accepted by the constructors and only rejected here, when
            ' validation actually runs.
            If minimumProperty Is Nothing Then
                Throw New ArgumentNullException(NameOf(minimumProperty))
            End If

            If maximumProperty Is Nothing Then
                Throw New ArgumentNullException(NameOf(maximumProperty))
            End If

            Dim minimum As Double

            ' Any conversion failure is rethrown as an ArgumentException that names the property
            ' by its display name, with the original exception kept as the inner exception.
            Try
                minimum = Convert.ToDouble(minimumProperty.Value)
            Catch ex As Exception
                Throw New ArgumentException($"{minimumProperty.DisplayName} is not a valid number", ex)
            End Try

            Dim maximum As Double

            Try
                maximum = Convert.ToDouble(maximumProperty.Value)
            Catch ex As Exception
                Throw New ArgumentException($"{maximumProperty.DisplayName} is not a valid number", ex)
            End Try

            ' With min 5 and max 5, this passes only when AllowEqual is True; the strict branch
            ' rejects equality.
            If allowEqual Then
                ' A minimum above the maximum fails in both modes: min 7 with max 3 throws here,
                ' while min 3 with max 7 passes either branch.
                If minimum > maximum Then
                    Throw New ArgumentException($"{minimumProperty.DisplayName} is higher than {maximumProperty.DisplayName}")
                End If
            Else
                If minimum >= maximum Then
                    Throw New ArgumentException($"{minimumProperty.DisplayName} is higher or equal to {maximumProperty.DisplayName}")
                End If
            End If

        End Sub

        ''' <summary>
        ''' These four fields are assigned only by the main constructor and are never changed
        ''' afterwards within this class.
        ''' </summary>
        Private m_MinimumProperty As ObjectProperty
        Private m_MaximumProperty As ObjectProperty
        Private m_AllowEqual As Boolean
        Private m_ValidationEnabledCallback As Func(Of Boolean)

    End Class
End Namespace
