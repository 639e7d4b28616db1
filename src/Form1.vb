' The main window: every setting of the controller, read from and written to the device.
Public Class Form1

    ' versions, then the EEPROM; from byte 2 on it is decoded and shown
    Private Sub ReadButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ReadButton.Click
        Try
            Dim replies() As String = AvrCommand(PortName.Text, "V", "R")
            SetVersions(replies(0))
            avrDataString = ConvertAvrEepDataToString(replies(1).Substring(4))
        Catch ex As Exception
            MsgBox("Read failed: " + ex.Message, MsgBoxStyle.OkOnly, "Error!")
            Exit Sub
        End Try
        ShowDataString()
    End Sub

    ' versions, then the fields packed into dataArray and sent
    Private Sub WriteButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles WriteButton.Click
        Try
            SetVersions(AvrCommand(PortName.Text, "V")(0))
            CollectData()
            ConvertAvrStringToEepData(avrDataString)
            Dim reply As String = AvrCommand(PortName.Text, WriteCommand())(0)
            If reply <> "OK" Then Throw New IO.IOException("the device answered " + reply)
        Catch ex As Exception
            MsgBox("Write failed: " + ex.Message, MsgBoxStyle.OkOnly, "Error!")
        End Try
    End Sub

End Class
