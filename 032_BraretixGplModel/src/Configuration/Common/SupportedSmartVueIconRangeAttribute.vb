Namespace Configuration.Common
''' <summary>
''' Attribute used to filter the enum members that are used in Smart Vue icon range.
''' </summary>
<AttributeUsage(AttributeTargets.Enum, AllowMultiple:=True)> _
Public Class SupportedSmartVueIconRangeAttribute
    Inherits Attribute

    ''' <summary>
    ''' AllowMultiple lets one enum carry this attribute once for each icon range it supports.
    ''' </summary>
    Private m_IconRange As SmartVueIconRange
    Public ReadOnly Property IconRange As SmartVueIconRange
        Get
            Return m_IconRange
        End Get
    End Property

    ''' <summary>
    ''' Default constructor for the SupportedSmartVueIconRange attribute
    ''' </summary>
    ''' <param name="iconRange">A value contained in <see cref="SmartVueIconRange"/>.</param>
    Public Sub New(iconRange As SmartVueIconRange)
        m_IconRange = iconRange
    End Sub
End Class
End Namespace
