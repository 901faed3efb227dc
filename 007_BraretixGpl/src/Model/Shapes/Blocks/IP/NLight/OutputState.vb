Namespace Model.Shapes.Blocks.IP.NLight

    ''' <summary>
    ''' The current data of an nLight BACnet object as the device reports it: its member names name
    ''' the hidden status ports (feature & "." & member) the nLight blocks add beside each value port.
    ''' </summary>
    Friend Class OutputState

        Friend Class CurrentData
            Public OutOfService As Boolean
            Public Update As Boolean
            Public Fault As Boolean
            Public Reliability As Integer
        End Class

    End Class

End Namespace
