' Stand-in for the ignition controller, which can't be had here: a console program that serves
' V, R and W on a serial port and keeps its EEPROM as hex in a file.
' Usage: mono Device.exe PORT EEPROM-FILE
Module Device_mod

    Public Sub Main(ByVal args() As String)
        Using port As New IO.Ports.SerialPort(args(0), 9600, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One)
            port.NewLine = vbCr
            port.Open()
            Console.WriteLine("serving " + args(0))
            Do
                Dim command As String = port.ReadLine()
                Dim eeprom As String = IO.File.ReadAllText(args(1)).Trim()
                If command = "V" Then
                    port.WriteLine("STANDIN 1.0 2.0 0105")
                ElseIf command = "R" Then
                    port.WriteLine(eeprom)
                ElseIf command.StartsWith("W") Then
                    ' the written bytes replace the first ones, the rest stay
                    command = command.Substring(1)
                    If eeprom.Length > command.Length Then command += eeprom.Substring(command.Length)
                    IO.File.WriteAllText(args(1), command + vbLf)
                    port.WriteLine("OK")
                End If
            Loop
        End Using
    End Sub

End Module
