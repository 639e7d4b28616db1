' Read and Write through Form1's buttons and the stand-in device that stubs/with-device starts.
Public Class LinkTests

    Private ReadOnly eepromFile As String = Environment.GetEnvironmentVariable("DEVICE_EEPROM")

    Public Sub New()
        My.Forms.Form1 = Nothing ' a new Form1, with empty fields
        My.Forms.Form1.PortName.Text = Environment.GetEnvironmentVariable("DEVICE_PORT")
        My.Forms.Form1.Show()
    End Sub

    <Fact>
    Public Sub ReadFillsTheFieldsFromTheDevice()
        DeviceTests.NoMessageBox(AddressOf My.Forms.Form1.ReadButton.PerformClick)
        With My.Forms.Form1
            Assert.Equal(12.5D, .StaticAngle.Value)
            Assert.Equal(150D, .DelayComp.Value)
            Assert.Equal(5D, .Ign1Tps3Angle1.Value)
            Assert.Equal(12500D, .Ign2Tps3Rpm12.Value)
            Assert.Equal(-1D, .Advance2.Value)
            Assert.Equal(11000D, .PowerJet1OffRpm.Value)
            Assert.True(.LatchingStop.Checked)
        End With
    End Sub

    <Fact>
    Public Sub WriteStoresThePackedFieldsOnTheDevice()
        Dim sample As String = IO.File.ReadAllText(eepromFile)
        Try
            DeviceTests.NoMessageBox(Sub()
                                         My.Forms.Form1.ReadButton.PerformClick()
                                         My.Forms.Form1.RevLimit.Value = 9000
                                         My.Forms.Form1.WriteButton.PerformClick()
                                     End Sub)
            ' byte 4, the rev limit in 100 rpm, is now 90; the rest is as read
            Assert.Equal(sample.Substring(0, 8) + "5A" + sample.Substring(10), IO.File.ReadAllText(eepromFile))
        Finally
            IO.File.WriteAllText(eepromFile, sample)
        End Try
    End Sub

End Class
