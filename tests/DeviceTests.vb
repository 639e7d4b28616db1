' device_mod on the sample EEPROM: decode, show then collect, pack, and its error paths.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)> ' one avrDataString, one dataArray

Public Class DeviceTests

    ' the sample's hex, and its tagged text decoded from byte 2 on as Read does
    Private ReadOnly sample As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "eeprom.hex")).Trim()
    Private ReadOnly decoded As String

    Public Sub New()
        SetVersions("TEST 1.0 2.0 0105")
        decoded = ConvertAvrEepDataToString(sample.Substring(4))
    End Sub

    <Fact>
    Public Sub DecodeGivesTheTaggedSettings()
        Assert.Contains("04: 0105 <data ver>", decoded)
        Assert.Contains("05: 12.5 <static angle>", decoded)
        Assert.Contains("06: 12000 <rev limit>", decoded)
        Assert.Contains("07: 150 <delay comp>", decoded)
        Assert.Contains("0b: 4 6 8.5 10.5 13 15.5 17.5 19.5 21.5 23.5 25.5 27.5 <ign angle #2>", decoded)
        Assert.Contains("0c: 1000 2000 3000 4000 5000 6000 7000 8000 9000 10000 11000 12000 <ign rev #1>", decoded)
        Assert.Contains("0e: 12 10 <nr ign points>", decoded)
        Assert.Contains("13: -2.5 <advance>", decoded)
        Assert.Contains("16: 8000 11000 <power jet>", decoded)
        Assert.Contains("17: 1 <latching stop>", decoded)
        ' power jet bytes are unsigned: 0x82 is 13000 rpm
        Assert.Contains("16: 13000 11000 <power jet>", ConvertAvrEepDataToString(sample.Substring(4, 248) + "82" + sample.Substring(254)))
    End Sub

    <Fact>
    Public Sub ShowThenCollectGivesTheSameValues()
        Dim shown As String = decoded.Replace("16: 8000 ", "16: 13000 ") ' a power jet rpm above 127 x 100
        avrDataString = shown
        NoMessageBox(AddressOf ShowDataString)
        With My.Forms.Form1
            Assert.Equal(12.5D, .StaticAngle.Value)
            Assert.Equal(27.5D, .Ign2Tps3Angle12.Value)
            Assert.Equal(12000D, .Ign1Tps3Rpm12.Value)
            Assert.Equal(-2.5D, .Advance.Value)
            Assert.True(.SmartShift.Checked)
            Assert.False(.IgnMapSw.Checked)
        End With
        CollectData()
        Assert.Equal(Values(shown), Values(avrDataString))
    End Sub

    ' the sample holds 16-bit angles low byte first (280 as 18 01) and negative advances as their
    ' low byte (-2.5 as E7)
    <Fact>
    Public Sub PackGivesTheEepromBytes()
        ConvertAvrStringToEepData(decoded)
        Assert.Equal(129UI, dataArraySize)
        Assert.Equal(sample, WriteCommand().Substring(1))
    End Sub

    <Fact>
    Public Sub MissingTagSetsDataError()
        dataError = 0
        Assert.Throws(Of InvalidCastException)(Sub() ConvertAvrStringToEepData(decoded.Replace("10: ", "")))
        Assert.Equal(1, dataError)
    End Sub

    <Fact>
    Public Sub MissingLatchingStopIsUncheckedWithoutError()
        My.Forms.Form1.LatchingStop.Checked = True
        avrDataString = decoded.Remove(decoded.IndexOf("17:"))
        NoMessageBox(AddressOf ShowDataString)
        Assert.False(My.Forms.Form1.LatchingStop.Checked)
        Assert.Equal(0, dataError)
    End Sub

    ' the numbers of each setting line, from 05: on
    Private Shared Function Values(ByVal text As String) As List(Of Double)
        Dim result As New List(Of Double)
        For Each word As String In text.Substring(text.IndexOf("05:")).Split(" "c, vbLf)
            If IsNumeric(word) Then result.Add(CDbl(word))
        Next word
        Return result
    End Function

    ' runs the action; a MsgBox would wait for ever under Xvfb, so one is closed and fails the test
    Public Shared Sub NoMessageBox(ByVal action As Action)
        Dim shown As Boolean = False
        Using timer As New Timer With {.Interval = 500}
            AddHandler timer.Tick, Sub()
                                       For Each box As Form In Application.OpenForms.OfType(Of Form).Where(Function(f) TypeOf f IsNot Form1).ToList()
                                           shown = True
                                           box.Close()
                                       Next box
                                   End Sub
            timer.Start()
            action()
        End Using
        Assert.False(shown, "a MsgBox was shown")
    End Sub

End Class
