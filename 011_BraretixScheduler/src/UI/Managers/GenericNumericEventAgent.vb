Namespace UI.Managers
Public MustInherit Class GenericNumericEventAgent(Of T As {IFormattable, IConvertible, IComparable, IComparable(Of T), IEquatable(Of T)})
    Inherits Managers.EventAgentBase

    ''' <summary>
    ''' Recupere ou definit la valeur maximum d'edition
    ''' </summary>
    ''' <value>Valeur maximum d'edition</value>
    ''' <returns>Valeur maximum d'edition</returns>
    Public Property Maximum As T
        Get
            Return m_Maxumum
        End Get
        Set(value As T)
            m_Maxumum = value
        End Set
    End Property
    Private m_Maxumum As T

    ''' <summary>
    ''' Recupere ou definit la valeur minimum d'edition
    ''' </summary>
    ''' <value>Valeur minimum d'edition</value>
    ''' <returns>Valeur minimum d'edition</returns>
    Public Property Minimum As T
        Get
            Return m_Minimum
        End Get
        Set(value As T)
            m_Minimum = value
        End Set
    End Property
    Private m_Minimum As T

    ''' <summary>
    ''' Recupere ou definit la valeur de l'editeur
    ''' </summary>
    Public Property Value As T
        Get
            Return m_Value
        End Get
        Set(value As T)
            m_Value = value
        End Set
    End Property
    Private m_Value As T

    ''' <summary>
    ''' Verifie si la valeur est contenue dans le plage min max de l'editeur
    ''' </summary>
    ''' <param name="value">valeur a verifier</param>
    ''' <returns>True si la valeur contenue; sinon false </returns>
    Protected Overrides Function IsValueInRange(value As Object) As Boolean
        Try
            ' Comparison runs on the converted Object values. Any conversion or comparison failure
            ' falls through to False.
            Dim valeur = Convert.ChangeType(value, GetType(T))
            If CBool(valeur >= Convert.ChangeType(Minimum, GetType(T))) AndAlso CBool(valeur <= Convert.ChangeType(Maximum, GetType(T))) Then
                Return True
            End If
        Catch ex As Exception
            'ok
        End Try
        'cette valeur verification renvoiyera toujours au faux dans qu'une erreur arrivera
        Return False
    End Function

    ''' <summary>
    ''' Recupere une valeur comprise entre le min et le max
    ''' </summary>
    ''' <param name="value">valeur a verifier</param>
    ''' <returns>la valeur seuil</returns>
    Protected Overrides Function GetValueInRange(value As Object) As Object
        If IsNumeric(value) Then
            ' Non-numeric input never raises; it is replaced by DefaultValue.
            Dim result = Tool.Convert.ToValue(CStr(value), GetValueType())
            Dim valeur = CType(Convert.ChangeType(result, GetType(T)), T)
            If valeur.CompareTo(Minimum) < 0 Then Return Minimum
            If valeur.CompareTo(Maximum) > 0 Then Return Maximum
            Return result
        Else
            Return DefaultValue
        End If
    End Function

    ''' <summary>
    ''' Recupere le message de la plage de valeurs de l'editeur
    ''' </summary>
    ''' <returns>Message</returns>
    Protected Overridable Function GetRangeMessage() As String
        Dim attributes = Tool.Attribute.GetEnumMemberAttribute(Of UI.Enums.Attributes.EditorTypeAttribute)(EditorType)

        ' "{0}" is passed as an argument so the result keeps a literal {0}, e.g. "The value '{0}'
        ' was not in the range [0, 10] for ..." for a later String.Format with the rejected value.
        Return String.Format("The value '{0}' was not in the range [{1}, {2}] for {3} {4}.",
                            "{0}", Convert.ToString(Minimum), Convert.ToString(Maximum),
                            Tool.Text.GetArticle(attributes.DisplayName), attributes.DisplayName.ToLower())
    End Function

#Region "Constructors"

    Public Sub New(owner As EventManager, ByVal key As String, ByVal value As Infragistics.Win.UltraWinSchedule.UltraDayView)
        MyBase.New(owner, key, value)
    End Sub

    Public Sub New(owner As EventManager, ByVal key As String, ByVal value As Infragistics.Win.UltraWinSchedule.UltraDayView,
                            minimumvalue As T, maximumvalue As T, defaultValue As Object,
                            index As Enums.EditorType)
        MyBase.New(owner, key, value)
        InitializeClass(owner, minimumvalue, maximumvalue, defaultValue, index)
    End Sub

    Protected Overrides Sub InitializeValues(minValue As Object, maxValue As Object, defaultValue As Object,
                                    index As Enums.EditorType)
        Dim type = GetType(T)
        ' definire les bonne valeur de affichage
        Minimum = CType(Convert.ChangeType(minValue, type), T)
        Maximum = CType(Convert.ChangeType(maxValue, type), T)

        ' definir la valeur de editeur par defaut
        If defaultValue Is Nothing OrElse
                    String.IsNullOrEmpty(CStr(defaultValue)) Then
            Me.DefaultValue = Convert.ChangeType(Minimum, type)
        Else
            Me.DefaultValue = Convert.ChangeType(defaultValue, type)
        End If

        EditorType = index
    End Sub

    Protected Overrides Sub InitializeValues(defaultValue As Object, index As Enums.EditorType)
        Dim type = GetType(T)
        Dim convertedDefaultValue = CType(Convert.ChangeType(defaultValue, type), T)

        ' definire les bonne valeur de affichage
        InitializeValues(type.GetField("MinValue").GetValue(convertedDefaultValue),
                         type.GetField("MaxValue").GetValue(convertedDefaultValue),
                         convertedDefaultValue, index)
    End Sub

#End Region

End Class
End Namespace
