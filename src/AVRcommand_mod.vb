' The device link: the controller's versions and its EEPROM over the serial port.
Module AVRcommand_mod

    ' versions the device answers to "V"
    Public AvrDeviceVerTxt As String = ""
    Public AvrBootVer As String = ""
    Public AvrSoftwareVer As String = ""
    Public AvrDataVer As String = ""

    ' opens the port, sends each command and returns the device's reply to each
    Public Function AvrCommand(ByVal portName As String, ByVal ParamArray commands() As String) As String()
        Dim replies(commands.Length - 1) As String
        Using port As New IO.Ports.SerialPort(portName, 9600, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One)
            port.NewLine = vbCr
            port.ReadTimeout = 3000 ' a reply that doesn't come by then is an error
            port.Open()
            For i As Integer = 0 To commands.Length - 1
                port.WriteLine(commands(i))
                replies(i) = port.ReadLine()
            Next i
        End Using
        Return replies
    End Function

    ' takes the reply to "V": device ver, boot ver, software ver, data ver
    Public Sub SetVersions(ByVal reply As String)
        Dim versions() As String = reply.Split(" "c)
        AvrDeviceVerTxt = versions(0)
        AvrBootVer = versions(1)
        AvrSoftwareVer = versions(2)
        AvrDataVer = versions(3)
    End Sub

    ' the "W" command: dataArray(0 .. dataArraySize - 1) as hex
    Public Function WriteCommand() As String
        Dim command As String = "W"
        For i As Integer = 0 To dataArraySize - 1
            command += dataArray(i).ToString("X2")
        Next i
        Return command
    End Function

End Module
