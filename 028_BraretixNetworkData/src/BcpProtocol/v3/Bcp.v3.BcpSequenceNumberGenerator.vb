Option Strict On
Option Explicit On

Namespace BcpProtocol.v3

    ''' <summary>
    ''' The BcpSequenceNumberGenerator class is used to generate sequential incremental 
    ''' integer numbers between a minimum and maximum value. It is used by Bcp message
    ''' objects to generate sequence number for SequenceNumber properties.
    ''' </summary>
    Friend Class BcpSequenceNumberGenerator

        ' Members
        Private Const MinimumSequenceNumber As Integer = 0
        Private Const MaximumSequenceNumber As Integer = 1000

        Private m_CurrentNumber As Integer


        ''' <summary>
        ''' Initializes a new instance of the BcpSequenceNumberGenerator class.
        ''' </summary>
        Public Sub New()
            ResetNumber()
        End Sub

        ''' <summary>
        ''' Gets the next number in the sequence.
        ''' </summary>
        ''' <returns>The next number in the sequence.</returns>
        Public Function GetNextNumber() As Integer
            If m_CurrentNumber >= MaximumSequenceNumber Then
                ResetNumber()
            End If

            m_CurrentNumber += 1

            Return m_CurrentNumber
        End Function

        ''' <summary>
        ''' Resets the current number to the minimum value - 1.
        ''' </summary>
        Public Sub ResetNumber()
            m_CurrentNumber = MinimumSequenceNumber - 1
        End Sub

    End Class

End Namespace
