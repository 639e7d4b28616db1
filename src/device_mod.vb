''' <summary>
''' Converts ignition settings between four forms: a string holding the device's EEPROM bytes at two
''' characters per byte, a tagged text with one "NN: values &lt;label&gt;" line per setting, the
''' Form1 controls, and a packed byte image in dataArray. ConvertAvrEepDataToString turns the EEPROM
''' string into tagged text. ShowDataString copies the tagged text in avrDataString onto Form1, and
''' CollectData rebuilds avrDataString from Form1. ConvertAvrStringToEepData packs tagged text into
''' dataArray bytes 0 to 128 and sets dataArraySize. All four methods share one layout: tags 00 to
''' 17 in the same order, with each scale factor (tenths of a degree, steps of 100 or 10) applied
''' one way when unpacking and the opposite way when packing. ShowDataString needs avrDataString
''' filled first, and the packer needs every tag from 04 to 17 in its input.
''' </summary>
Module device_mod
    ' this module contains all AVR device specific settings 

    ' stores the displayed data string
    Public avrEepDataString As String      ' string is in AVR (TSM02) data format
    ''' <summary>
    ''' Tagged text, one "NN: values &lt;label&gt;" line per setting ending in vbCrLf; CollectData
    ''' writes it and ShowDataString reads it.
    ''' </summary>
    Public avrDataString As String      ' string is in common data format

    ' Dimension arrays to store the AVR TSM02 and PC-MAP EEPROM data
    Public dataArray(2048) As Byte
    ''' <summary>
    ''' Count of bytes packed into dataArray; ConvertAvrStringToEepData sets it to 129, covering
    ''' indices 0 through 128.
    ''' </summary>
    Public dataArraySize As UInt32

    ''' <summary>
    ''' StringIn holds two characters per byte, starting at dataArray byte 2, so character offset =
    ''' 2 × (byte − 2): the angle table at character 60 is byte 32, and latching stop at character
    ''' 252 is byte 128. The last field read ends at character 253, so StringIn shorter than 254
    ''' characters makes Substring throw. The version lines are not taken from StringIn but from
    ''' AVRcommand_mod, so the result mixes device data with the versions already known there.
    ''' </summary>
    Public Function ConvertAvrEepDataToString(ByVal StringIn As String) As String

        Dim strTemp As String
        Dim strTemp2 As String
        Dim strTemp3 As String
        Dim strTemp4 As String
        Dim strTemp5 As String
        Dim strTemp6 As String
        Dim strTemp7 As String
        Dim strTemp8 As String
        Dim strTemp9 As String
        Dim strTemp10 As String
        Dim strTemp11 As String
        Dim strTemp12 As String

        Dim StringOut As String = "00: " + vbCrLf ' skip 2x  0xAA & 0xAA

        ' CollectData writes a fixed text on this line instead of AvrDeviceVerTxt, so the two
        ' producers of tagged text can differ here.
        StringOut += "01: " + AVRcommand_mod.AvrDeviceVerTxt + " <device ver>" + vbCrLf

        StringOut += "02: " + AVRcommand_mod.AvrBootVer + " <boot ver>" + vbCrLf
        StringOut += "03: " + AVRcommand_mod.AvrSoftwareVer + " <software ver>" + vbCrLf
        StringOut += "04: " + AVRcommand_mod.AvrDataVer + " <data ver>" + vbCrLf

        ' static angle
        strTemp = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(0, 4)) / 10) ' add /10 for angle
        StringOut += "05: " + strTemp + " <static angle>" + vbCrLf

        ' rev limit
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(4, 2)) * 100)
        StringOut += "06: " + strTemp + " <rev limit>" + vbCrLf

        ' delay comp
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(6, 2)) * 10)
        StringOut += "07: " + strTemp + " <delay comp>" + vbCrLf

        ' pulses per rev
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(8, 2))) ' for info only
        StringOut += "08: " + strTemp + " <pulse per rev>" + vbCrLf

        ' ignition setting nr
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(10, 2))) ' for info only
        StringOut += "09: " + strTemp + " <ign setting nr>" + vbCrLf

        ' ignition rpm data
        strTemp = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(60, 4)) / 10) ' convert to degree
        strTemp2 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(64, 4)) / 10)
        strTemp3 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(68, 4)) / 10)
        strTemp4 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(72, 4)) / 10)
        strTemp5 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(76, 4)) / 10)
        strTemp6 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(80, 4)) / 10)
        strTemp7 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(84, 4)) / 10)
        strTemp8 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(88, 4)) / 10)
        strTemp9 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(92, 4)) / 10)
        strTemp10 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(96, 4)) / 10)
        strTemp11 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(100, 4)) / 10)
        strTemp12 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(104, 4)) / 10)

        StringOut += "0a: " + strTemp + " " + strTemp2 + " " + strTemp3 + " " + strTemp4 + " " + strTemp5 + " " + strTemp6 + " " + strTemp7 + " " + strTemp8 + " " + strTemp9 + " " + strTemp10 + " " + strTemp11 + " " + strTemp12 + " <ign angle #1>" + vbCrLf

        ' Second angle table starts at character 108 (byte 56), right after the twelve fields of
        ' the first table.
        strTemp = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(108, 4)) / 10) ' convert to degree
        strTemp2 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(112, 4)) / 10)
        strTemp3 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(116, 4)) / 10)
        strTemp4 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(120, 4)) / 10)
        strTemp5 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(124, 4)) / 10)
        strTemp6 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(128, 4)) / 10)
        strTemp7 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(132, 4)) / 10)
        strTemp8 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(136, 4)) / 10)
        strTemp9 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(140, 4)) / 10)
        strTemp10 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(144, 4)) / 10)
        strTemp11 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(148, 4)) / 10)
        strTemp12 = CStr(Func_mod.Convert16StrToDec(StringIn.Substring(152, 4)) / 10)

        StringOut += "0b: " + strTemp + " " + strTemp2 + " " + strTemp3 + " " + strTemp4 + " " + strTemp5 + " " + strTemp6 + " " + strTemp7 + " " + strTemp8 + " " + strTemp9 + " " + strTemp10 + " " + strTemp11 + " " + strTemp12 + " <ign angle #2>" + vbCrLf

        ' Twelve one-byte rpm fields from character 180 (byte 92); characters 156–179 (bytes
        ' 80–91, the fixed rpm steps the packer generates) are skipped.
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(180, 2)))
        strTemp2 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(182, 2)))
        strTemp3 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(184, 2)))
        strTemp4 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(186, 2)))
        strTemp5 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(188, 2)))
        strTemp6 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(190, 2)))
        strTemp7 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(192, 2)))
        strTemp8 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(194, 2)))
        strTemp9 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(196, 2)))
        strTemp10 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(198, 2)))
        strTemp11 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(200, 2)))
        strTemp12 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(202, 2)))

        ' Scaling by 100 is done by appending the text "00" rather than multiplying, so 45 shows
        ' as 4500; a zero byte gives "000", which still reads back as 0.
        StringOut += "0c: " + strTemp + "00 " + strTemp2 + "00 " + strTemp3 + "00 " + strTemp4 + "00 " + strTemp5 + "00 " + strTemp6 + "00 " + strTemp7 + "00 " + strTemp8 + "00 " + strTemp9 + "00 " + strTemp10 + "00 " + strTemp11 + "00 " + strTemp12 + "00 <ign rev #1>" + vbCrLf

        ' Second rpm table, bytes 104–115, shown the same way as the first.
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(204, 2)))
        strTemp2 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(206, 2)))
        strTemp3 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(208, 2)))
        strTemp4 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(210, 2)))
        strTemp5 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(212, 2)))
        strTemp6 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(214, 2)))
        strTemp7 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(216, 2)))
        strTemp8 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(218, 2)))
        strTemp9 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(220, 2)))
        strTemp10 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(222, 2)))
        strTemp11 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(224, 2)))
        strTemp12 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(226, 2)))

        StringOut += "0d: " + strTemp + "00 " + strTemp2 + "00 " + strTemp3 + "00 " + strTemp4 + "00 " + strTemp5 + "00 " + strTemp6 + "00 " + strTemp7 + "00 " + strTemp8 + "00 " + strTemp9 + "00 " + strTemp10 + "00 " + strTemp11 + "00 " + strTemp12 + "00 <ign rev #2>" + vbCrLf

        ' ignition nr of points
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(230, 2)))
        strTemp2 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(232, 2)))
        StringOut += "0e: " + strTemp + " " + strTemp2 + " <nr ign points>" + vbCrLf

        ' shift light
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(234, 2)) * 100)
        StringOut += "0f: " + strTemp + " <shift light>" + vbCrLf

        ' shift kill time
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(236, 2)))
        StringOut += "10: " + strTemp + " <kill time>" + vbCrLf

        ' smart shift
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(238, 2)))
        StringOut += "11: " + strTemp + " <smart shift>" + vbCrLf

        ' ign sw
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(240, 2)))
        StringOut += "12: " + strTemp + " <ign sw>" + vbCrLf

        ' advance
        strTemp = CStr(Func_mod.ConvertStrToSignedDec(StringIn.Substring(242, 2)) / 10) ' add /10 for angle
        StringOut += "13: " + strTemp + " <advance>" + vbCrLf

        ' advance 1
        strTemp = CStr(Func_mod.ConvertStrToSignedDec(StringIn.Substring(244, 2)) / 10) ' add /10 for angle
        StringOut += "14: " + strTemp + " <advance 1>" + vbCrLf

        ' advance 2
        strTemp = CStr(Func_mod.ConvertStrToSignedDec(StringIn.Substring(246, 2)) / 10) ' add /10 for angle
        StringOut += "15: " + strTemp + " <advance 2>" + vbCrLf

        ' powerjet on/off
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(248, 2)) * 100)
        strTemp2 = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(250, 2)) * 100)
        StringOut += "16: " + strTemp + " " + strTemp2 + " <power jet>" + vbCrLf

        ' latching stop
        strTemp = CStr(Func_mod.ConvertStrToDec(StringIn.Substring(252, 2)))
        StringOut += "17: " + strTemp + " <latching stop>" + vbCrLf

        Return StringOut

    End Function

    ' --------------------------
    '= show data in string format
    '- in property tab
    Public Sub ShowDataString()

        Dim strData As String
        Dim stringsize As UInt32
        Dim StartAddress As UInt32

        ' dataError is cleared here and tested at the end; within this method it is only ever
        ' written with 0, including in the Catch below.
        dataError = 0

        '= static angle
        StartAddress = GetDataPosition(avrDataString, "05:", 0) 'get first address of data array
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.StaticAngle.Text = strData

        '= rev limit
        StartAddress = GetDataPosition(avrDataString, "06:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.RevLimit.Text = strData

        '= delay comp
        StartAddress = GetDataPosition(avrDataString, "07:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.DelayComp.Text = strData

        '= pulse per rev
        StartAddress = GetDataPosition(avrDataString, "08:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.PulsesPerRev.Text = strData

        '= ign setting nr
        StartAddress = GetDataPosition(avrDataString, "09:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.IgnMap.Text = strData

        ' block 0 & 1 ignition settings
        For i As Byte = 0 To 11 Step 1
            StartAddress = GetDataPosition(avrDataString, "0a:", i)
            stringsize = GetDataLength(avrDataString, StartAddress)
            If i = 0 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle1.Text = strData
            If i = 1 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle2.Text = strData
            If i = 2 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle3.Text = strData
            If i = 3 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle4.Text = strData
            If i = 4 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle5.Text = strData
            If i = 5 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle6.Text = strData
            If i = 6 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle7.Text = strData
            If i = 7 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle8.Text = strData
            If i = 8 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle9.Text = strData
            If i = 9 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle10.Text = strData
            If i = 10 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle11.Text = strData
            If i = 11 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Angle12.Text = strData
        Next i
        For i As Byte = 0 To 11 Step 1
            StartAddress = GetDataPosition(avrDataString, "0b:", i)
            stringsize = GetDataLength(avrDataString, StartAddress)
            If i = 0 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle1.Text = strData
            If i = 1 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle2.Text = strData
            If i = 2 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle3.Text = strData
            If i = 3 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle4.Text = strData
            If i = 4 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle5.Text = strData
            If i = 5 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle6.Text = strData
            If i = 6 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle7.Text = strData
            If i = 7 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle8.Text = strData
            If i = 8 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle9.Text = strData
            If i = 9 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle10.Text = strData
            If i = 10 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle11.Text = strData
            If i = 11 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Angle12.Text = strData
        Next i

        ' block 2 & 3 ignition settings
        For i As Byte = 0 To 11 Step 1
            ' The rpm lines hold full rpm text such as 4500, written by either producer, and go
            ' onto the controls unchanged.
            StartAddress = GetDataPosition(avrDataString, "0c:", i)
            stringsize = GetDataLength(avrDataString, StartAddress)
            If i = 0 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm1.Text = strData
            If i = 1 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm2.Text = strData
            If i = 2 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm3.Text = strData
            If i = 3 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm4.Text = strData
            If i = 4 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm5.Text = strData
            If i = 5 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm6.Text = strData
            If i = 6 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm7.Text = strData
            If i = 7 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm8.Text = strData
            If i = 8 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm9.Text = strData
            If i = 9 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm10.Text = strData
            If i = 10 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm11.Text = strData
            If i = 11 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign1Tps3Rpm12.Text = strData
        Next i
        For i As Byte = 0 To 11 Step 1
            StartAddress = GetDataPosition(avrDataString, "0d:", i)
            stringsize = GetDataLength(avrDataString, StartAddress)
            If i = 0 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm1.Text = strData
            If i = 1 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm2.Text = strData
            If i = 2 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm3.Text = strData
            If i = 3 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm4.Text = strData
            If i = 4 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm5.Text = strData
            If i = 5 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm6.Text = strData
            If i = 6 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm7.Text = strData
            If i = 7 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm8.Text = strData
            If i = 8 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm9.Text = strData
            If i = 9 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm10.Text = strData
            If i = 10 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm11.Text = strData
            If i = 11 Then strData = avrDataString.Substring(StartAddress, stringsize) : Form1.Ign2Tps3Rpm12.Text = strData
        Next i

        ' nr of ignition points
        StartAddress = GetDataPosition(avrDataString, "0e:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.IgnMap1Points.Text = strData
        '
        StartAddress = GetDataPosition(avrDataString, "0e:", 1)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.IgnMap2Points.Text = strData

        '= shift light
        StartAddress = GetDataPosition(avrDataString, "0f:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.ShiftLight.Text = strData

        '= shift kill time
        StartAddress = GetDataPosition(avrDataString, "10:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.ShiftKillTime.Text = strData

        '= smart shift
        StartAddress = GetDataPosition(avrDataString, "11:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        ' Assigning the text to Checked relies on VB string-to-Boolean conversion: "1" gives True,
        ' "0" gives False, and text that is neither a number nor True/False throws.
        Form1.SmartShift.Checked = strData

        '= ignition switch
        StartAddress = GetDataPosition(avrDataString, "12:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.IgnMapSw.Checked = strData

        '= advance
        StartAddress = GetDataPosition(avrDataString, "13:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.Advance.Text = strData

        '= advance 1
        StartAddress = GetDataPosition(avrDataString, "14:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.Advance1.Text = strData

        '= advance 2
        StartAddress = GetDataPosition(avrDataString, "15:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.Advance2.Text = strData

        '= powerjet on rpm
        StartAddress = GetDataPosition(avrDataString, "16:", 0)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.PowerJet1OnRpm.Text = strData

        '= powerjet off rpm
        StartAddress = GetDataPosition(avrDataString, "16:", 1)
        stringsize = GetDataLength(avrDataString, StartAddress)
        strData = avrDataString.Substring(StartAddress, stringsize)
        Form1.PowerJet1OffRpm.Text = strData

        ' Only the latch-stop lookup is guarded: if any of its steps throws, the checkbox is
        ' cleared and no error is flagged, so a string lacking a usable "17:" value still loads. A
        ' failure in any earlier lookup is not caught here.
        Try
            '= latch stop
            StartAddress = GetDataPosition(avrDataString, "17:", 0)
            stringsize = GetDataLength(avrDataString, StartAddress)
            strData = avrDataString.Substring(StartAddress, stringsize)
            Form1.LatchingStop.Checked = strData
        Catch
            dataError = 0
            Form1.LatchingStop.Checked = False
        End Try

        ' The message box shows only when dataError is 1 after all the lookups.
        If dataError = 1 Then
            MsgBox("Data error!", MsgBoxStyle.OkOnly, "Error!")
        End If

    End Sub

    ' create string of device data, after all settings form data
    Public Sub CollectData()

        Dim TempString As String
        Dim TempString2 As String
        Dim TempString3 As String
        Dim TempString4 As String
        Dim TempString5 As String
        Dim TempString6 As String
        Dim TempString7 As String
        Dim TempString8 As String
        Dim TempString9 As String
        Dim TempString10 As String

        ' Builds the same line sequence as ConvertAvrEepDataToString, in the same tag order, but
        ' the values come from Form1 and are already in display units.
        avrDataString = "00: " & vbCrLf ' skip 2x  0xAA & 0xAA

        avrDataString += "01: PI-JSTL01 <device ver>" + vbCrLf

        avrDataString += "02: " + AVRcommand_mod.AvrBootVer + " <boot ver>" + vbCrLf
        avrDataString += "03: " + AVRcommand_mod.AvrSoftwareVer + " <software ver>" + vbCrLf
        avrDataString += "04: " + AVRcommand_mod.AvrDataVer + " <data ver>" + vbCrLf

        '= static angle
        TempString = CStr(Form1.StaticAngle.Value * 10 / 10)
        avrDataString += "05: " + TempString + " <static angle>" + vbCrLf

        '= rev limit
        TempString = CStr(Form1.RevLimit.Value)
        avrDataString += "06: " + TempString + " <rev limit>" + vbCrLf

        '= delay comp
        TempString = CStr(Form1.DelayComp.Value)
        avrDataString += "07: " + TempString + " <delay comp>" + vbCrLf

        '= pulses per rev
        TempString = CStr(Form1.PulsesPerRev.Value)
        avrDataString += "08: " + TempString + " <pulse per rev>" + vbCrLf

        '= ign setting nr
        TempString = CStr(Form1.IgnMap.Value)
        avrDataString += "09: " + TempString + " <ign setting nr>" + vbCrLf

        '= ignition rpm data  in common string
        TempString = CStr(Form1.Ign1Tps3Angle1.Value)
        TempString2 = CStr(Form1.Ign1Tps3Angle2.Value)
        TempString3 = CStr(Form1.Ign1Tps3Angle3.Value)
        TempString4 = CStr(Form1.Ign1Tps3Angle4.Value)
        TempString5 = CStr(Form1.Ign1Tps3Angle5.Value)
        TempString6 = CStr(Form1.Ign1Tps3Angle6.Value)
        TempString7 = CStr(Form1.Ign1Tps3Angle7.Value)
        TempString8 = CStr(Form1.Ign1Tps3Angle8.Value)
        TempString9 = CStr(Form1.Ign1Tps3Angle9.Value)
        TempString10 = CStr(Form1.Ign1Tps3Angle10.Value)
        Dim TempString11 As String = CStr(Form1.Ign1Tps3Angle11.Value)
        Dim TempString12 As String = CStr(Form1.Ign1Tps3Angle12.Value)
        avrDataString += "0a: " + TempString + " " + TempString2 + " " + TempString3 + " " + _
            TempString4 + " " + TempString5 + " " + TempString6 + " " + TempString7 + " " + _
            TempString8 + " " + TempString9 + " " + TempString10 + " " + TempString11 + " " + TempString12 + " <ign angle #1>" + vbCrLf

        TempString = CStr(Form1.Ign2Tps3Angle1.Value)
        TempString2 = CStr(Form1.Ign2Tps3Angle2.Value)
        TempString3 = CStr(Form1.Ign2Tps3Angle3.Value)
        TempString4 = CStr(Form1.Ign2Tps3Angle4.Value)
        TempString5 = CStr(Form1.Ign2Tps3Angle5.Value)
        TempString6 = CStr(Form1.Ign2Tps3Angle6.Value)
        TempString7 = CStr(Form1.Ign2Tps3Angle7.Value)
        TempString8 = CStr(Form1.Ign2Tps3Angle8.Value)
        TempString9 = CStr(Form1.Ign2Tps3Angle9.Value)
        TempString10 = CStr(Form1.Ign2Tps3Angle10.Value)
        TempString11 = CStr(Form1.Ign2Tps3Angle11.Value)
        TempString12 = CStr(Form1.Ign2Tps3Angle12.Value)
        avrDataString += "0b: " + TempString + " " + TempString2 + " " + TempString3 + " " + _
            TempString4 + " " + TempString5 + " " + TempString6 + " " + TempString7 + " " + _
            TempString8 + " " + TempString9 + " " + TempString10 + " " + TempString11 + " " + TempString12 + " <ign angle #2>" + vbCrLf

        ' Rpm values are written in full, for example 4500; the packer divides by 100 to fit one
        ' byte each.
        TempString = CStr(Form1.Ign1Tps3Rpm1.Value)
        TempString2 = CStr(Form1.Ign1Tps3Rpm2.Value)
        TempString3 = CStr(Form1.Ign1Tps3Rpm3.Value)
        TempString4 = CStr(Form1.Ign1Tps3Rpm4.Value)
        TempString5 = CStr(Form1.Ign1Tps3Rpm5.Value)
        TempString6 = CStr(Form1.Ign1Tps3Rpm6.Value)
        TempString7 = CStr(Form1.Ign1Tps3Rpm7.Value)
        TempString8 = CStr(Form1.Ign1Tps3Rpm8.Value)
        TempString9 = CStr(Form1.Ign1Tps3Rpm9.Value)
        TempString10 = CStr(Form1.Ign1Tps3Rpm10.Value)
        TempString11 = CStr(Form1.Ign1Tps3Rpm11.Value)
        TempString12 = CStr(Form1.Ign1Tps3Rpm12.Value)
        avrDataString += "0c: " + TempString + " " + TempString2 + " " + TempString3 + " " + _
            TempString4 + " " + TempString5 + " " + TempString6 + " " + TempString7 + " " + _
            TempString8 + " " + TempString9 + " " + TempString10 + " " + TempString11 + " " + TempString12 + " <ign Rpm #1>" + vbCrLf

        TempString = CStr(Form1.Ign2Tps3Rpm1.Value)
        TempString2 = CStr(Form1.Ign2Tps3Rpm2.Value)
        TempString3 = CStr(Form1.Ign2Tps3Rpm3.Value)
        TempString4 = CStr(Form1.Ign2Tps3Rpm4.Value)
        TempString5 = CStr(Form1.Ign2Tps3Rpm5.Value)
        TempString6 = CStr(Form1.Ign2Tps3Rpm6.Value)
        TempString7 = CStr(Form1.Ign2Tps3Rpm7.Value)
        TempString8 = CStr(Form1.Ign2Tps3Rpm8.Value)
        TempString9 = CStr(Form1.Ign2Tps3Rpm9.Value)
        TempString10 = CStr(Form1.Ign2Tps3Rpm10.Value)
        TempString11 = CStr(Form1.Ign2Tps3Rpm11.Value)
        TempString12 = CStr(Form1.Ign2Tps3Rpm12.Value)
        avrDataString += "0d: " + TempString + " " + TempString2 + " " + TempString3 + " " + _
            TempString4 + " " + TempString5 + " " + TempString6 + " " + TempString7 + " " + _
            TempString8 + " " + TempString9 + " " + TempString10 + " " + TempString11 + " " + TempString12 + " <ign rev #2>" + vbCrLf


        ' nr of ignition points
        TempString = CStr(Form1.IgnMap1Points.Value)
        TempString2 = CStr(Form1.IgnMap2Points.Value)
        avrDataString += "0e: " + TempString + " " + TempString2 + " <nr ign points>" + vbCrLf

        '= shift light
        TempString = CStr(Form1.ShiftLight.Value)
        avrDataString += "0f: " + TempString + " <shift light>" + vbCrLf

        '= shift kill time
        TempString = CStr(Form1.ShiftKillTime.Value)
        avrDataString += "10: " + TempString + " <kill time>" + vbCrLf

        '= smart shift
        TempString = "0"
        If Form1.SmartShift.Checked = True Then TempString = "1"
        avrDataString += "11: " + TempString + " <smart shift>" + vbCrLf

        '= ignition switch
        TempString = "0"
        If Form1.IgnMapSw.Checked = True Then TempString = "1"
        avrDataString += "12: " + TempString + " <ign sw>" + vbCrLf

        '= advance
        TempString = CStr(Form1.Advance.Value * 10 / 10)
        avrDataString += "13: " + TempString + " <advance>" + vbCrLf

        '= advance 1
        TempString = CStr(Form1.Advance1.Value * 10 / 10)
        avrDataString += "14: " + TempString + " <advance 1>" + vbCrLf

        '= advance 2
        TempString = CStr(Form1.Advance2.Value * 10 / 10)
        avrDataString += "15: " + TempString + " <advance 2>" + vbCrLf

        '= powerjet on/off rpm
        TempString = CStr(Form1.PowerJet1OnRpm.Value)
        TempString2 = CStr(Form1.PowerJet1OffRpm.Value)
        avrDataString += "16: " + TempString + " " + TempString2 + " <power jet>" + vbCrLf

        '= latching stop
        TempString = "0"
        If Form1.LatchingStop.Checked = True Then TempString = "1"
        avrDataString += "17: " + TempString + " <latching stop>" + vbCrLf

    End Sub

    ' convert the common string to eep size data array 
    Public Sub ConvertAvrStringToEepData(ByRef dataString As String)

        ' Packs the tagged text into dataArray, in the byte layout set out below.
        Dim TempString As String
        Dim stringsize As UInt32
        Dim StartAddress As UInt32
        Dim IntTemp As Integer

        '= data ver
        StartAddress = GetDataPosition(dataString, "04:", 0) 'get first address of data array
        TempString = dataString.Substring(StartAddress, 2)
        dataArray(0) = CByte(TempString)
        TempString = dataString.Substring(StartAddress + 2, 2)
        dataArray(1) = CByte(TempString)

        '= static angle
        StartAddress = GetDataPosition(dataString, "05:", 0) 'get first address of data array
        stringsize = GetDataLength(dataString, StartAddress)
        IntTemp = CDbl(dataString.Substring(StartAddress, stringsize)) * 10
        dataArray(2) = IntTemp And &HFF
        ' Masking with &HFF00 before the shift keeps the upper byte in range, so a negative value
        ' such as −10 gives byte 3 = 255.
        dataArray(3) = (IntTemp And &HFF00) >> 8

        '= rev limit
        StartAddress = GetDataPosition(dataString, "06:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        ' Double-to-Byte assignment rounds and throws an OverflowException above 255, so a rev
        ' limit over 25549 cannot be packed; 8500 gives 85.
        dataArray(4) = CDbl(dataString.Substring(StartAddress, stringsize)) / 100

        '= delay comp
        StartAddress = GetDataPosition(dataString, "07:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        dataArray(5) = CDbl(dataString.Substring(StartAddress, stringsize)) / 10

        '= pulses per rev
        StartAddress = GetDataPosition(dataString, "08:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        ' Assigning the text directly to a Byte relies on VB's implicit conversion, so it must be
        ' a whole number from 0 to 255.
        dataArray(6) = dataString.Substring(StartAddress, stringsize)

        '= ign setting nr
        StartAddress = GetDataPosition(dataString, "09:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        dataArray(7) = dataString.Substring(StartAddress, stringsize)

        '= ignition rpm data  in common string
        For index As Byte = 0 To 11 Step 1
            dataArray(8 + index * 2) = &HAA ' store address
            dataArray(9 + index * 2) = 0 ' store dummy
        Next index
        For index As Byte = 0 To 11 Step 1
            StartAddress = GetDataPosition(dataString, "0a:", index)
            stringsize = GetDataLength(dataString, StartAddress)
            ' Each angle becomes tenths of a degree in two bytes, low byte first: value index n
            ' lands at bytes 32 + 2n and 33 + 2n, so index 11 fills bytes 54–55.
            IntTemp = CDbl(dataString.Substring(StartAddress, stringsize)) * 10 ' from angle to int
            dataArray(32 + index * 2) = IntTemp And &HFF
            dataArray(33 + index * 2) = (IntTemp And &HFF00) >> 8 ' store ignition angle
        Next index
        For index As Byte = 0 To 11 Step 1
            StartAddress = GetDataPosition(dataString, "0b:", index)
            stringsize = GetDataLength(dataString, StartAddress)
            ' The second angle table takes bytes 56–79, right after the first.
            IntTemp = CDbl(dataString.Substring(StartAddress, stringsize)) * 10 ' from angle to int
            dataArray(56 + index * 2) = IntTemp And &HFF
            dataArray(57 + index * 2) = (IntTemp And &HFF00) >> 8 ' store ignition angle
        Next index

        '= ignition rpm
        For index As Byte = 0 To 11 Step 1
            ' Bytes 80–91 are not read from the text: they are set to 20 + 10 × index, giving 20,
            ' 30, … 130, and the unpacker skips them.
            dataArray(80 + index) = 2000 / 100 + index * 1000 / 100 ' from int to byte
        Next index
        For index As Byte = 0 To 11 Step 1
            StartAddress = GetDataPosition(dataString, "0c:", index)
            stringsize = GetDataLength(dataString, StartAddress)
            ' One byte per rpm value, in steps of 100: 4500 gives 45 at byte 92 + index. Values
            ' over 25549 overflow the Byte.
            dataArray(92 + index) = CDbl(dataString.Substring(StartAddress, stringsize)) / 100 ' store ignition rpm
        Next index
        For index As Byte = 0 To 11 Step 1
            StartAddress = GetDataPosition(dataString, "0d:", index)
            stringsize = GetDataLength(dataString, StartAddress)
            ' Second rpm table, bytes 104–115.
            dataArray(104 + index) = CDbl(dataString.Substring(StartAddress, stringsize)) / 100 ' store ignition rpm
        Next index

        ' Byte 116 always holds 5, whatever the text says; the unpacker skips it.
        dataArray(116) = 5

        '= nr of ign points of ign pts array
        StartAddress = GetDataPosition(dataString, "0e:", 0) 'get first address of data array
        stringsize = GetDataLength(dataString, StartAddress)
        dataArray(117) = dataString.Substring(StartAddress, stringsize)
        StartAddress = GetDataPosition(dataString, "0e:", 1) 'get first address of data array
        stringsize = GetDataLength(dataString, StartAddress)
        dataArray(118) = dataString.Substring(StartAddress, stringsize)

        '= shift light
        StartAddress = GetDataPosition(dataString, "0f:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        ' Shift light rpm in steps of 100 at byte 119, same rounding and overflow rule as the rev
        ' limit.
        dataArray(119) = CDbl(dataString.Substring(StartAddress, stringsize)) / 100

        '= kill time
        StartAddress = GetDataPosition(dataString, "10:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        dataArray(120) = dataString.Substring(StartAddress, stringsize)

        '= smart shift
        StartAddress = GetDataPosition(dataString, "11:", 0)
        ' Smart shift and ign sw are stored as the 0 or 1 text converted to a byte; "True" or
        ' "False" text would not convert.
        stringsize = GetDataLength(dataString, StartAddress)
        dataArray(121) = dataString.Substring(StartAddress, stringsize)

        '= ignition switch
        StartAddress = GetDataPosition(dataString, "12:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        dataArray(122) = dataString.Substring(StartAddress, stringsize)

        '= advance
        StartAddress = GetDataPosition(dataString, "13:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        ' Multiplication binds tighter than And, so the tenths value is masked to its low 8 bits:
        ' −2.5 → −25 → 231, and 12.5 → 125. Values above 25.5 wrap silently.
        IntTemp = CDbl(dataString.Substring(StartAddress, stringsize)) * 10 And &HFF
        dataArray(123) = IntTemp

        '= advance 1
        StartAddress = GetDataPosition(dataString, "14:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        IntTemp = CDbl(dataString.Substring(StartAddress, stringsize)) * 10 And &HFF 'convert from angle
        dataArray(124) = IntTemp

        '= advance 2
        StartAddress = GetDataPosition(dataString, "15:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        IntTemp = CDbl(dataString.Substring(StartAddress, stringsize)) * 10 And &HFF 'convert from angle
        dataArray(125) = IntTemp

        '= powerjet on rpm
        StartAddress = GetDataPosition(dataString, "16:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        ' On rpm at byte 126 and off rpm at byte 127, each divided by 100 with the usual Byte
        ' rounding and overflow.
        dataArray(126) = CDbl(dataString.Substring(StartAddress, stringsize)) / 100 'convert

        '= powerjet off rpm
        StartAddress = GetDataPosition(dataString, "16:", 1)
        stringsize = GetDataLength(dataString, StartAddress)
        dataArray(127) = CDbl(dataString.Substring(StartAddress, stringsize)) / 100 'convert

        ' latching stop
        StartAddress = GetDataPosition(dataString, "17:", 0)
        stringsize = GetDataLength(dataString, StartAddress)
        ' Latching stop at byte 128 is the last byte packed; without a "17:" line in the input
        ' this conversion fails.
        dataArray(128) = dataString.Substring(StartAddress, stringsize)

        ' 129 bytes, indices 0 to 128, matching the highest index written above.
        dataArraySize = 129

    End Sub

End Module
