Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend StaticAngle, RevLimit, DelayComp, PulsesPerRev, IgnMap, IgnMap1Points, IgnMap2Points, ShiftLight,
        ShiftKillTime, Advance, Advance1, Advance2, PowerJet1OnRpm, PowerJet1OffRpm As New NumericBox
    Friend Ign1Tps3Angle1, Ign1Tps3Angle2, Ign1Tps3Angle3, Ign1Tps3Angle4, Ign1Tps3Angle5, Ign1Tps3Angle6,
        Ign1Tps3Angle7, Ign1Tps3Angle8, Ign1Tps3Angle9, Ign1Tps3Angle10, Ign1Tps3Angle11, Ign1Tps3Angle12 As New NumericBox
    Friend Ign2Tps3Angle1, Ign2Tps3Angle2, Ign2Tps3Angle3, Ign2Tps3Angle4, Ign2Tps3Angle5, Ign2Tps3Angle6,
        Ign2Tps3Angle7, Ign2Tps3Angle8, Ign2Tps3Angle9, Ign2Tps3Angle10, Ign2Tps3Angle11, Ign2Tps3Angle12 As New NumericBox
    Friend Ign1Tps3Rpm1, Ign1Tps3Rpm2, Ign1Tps3Rpm3, Ign1Tps3Rpm4, Ign1Tps3Rpm5, Ign1Tps3Rpm6,
        Ign1Tps3Rpm7, Ign1Tps3Rpm8, Ign1Tps3Rpm9, Ign1Tps3Rpm10, Ign1Tps3Rpm11, Ign1Tps3Rpm12 As New NumericBox
    Friend Ign2Tps3Rpm1, Ign2Tps3Rpm2, Ign2Tps3Rpm3, Ign2Tps3Rpm4, Ign2Tps3Rpm5, Ign2Tps3Rpm6,
        Ign2Tps3Rpm7, Ign2Tps3Rpm8, Ign2Tps3Rpm9, Ign2Tps3Rpm10, Ign2Tps3Rpm11, Ign2Tps3Rpm12 As New NumericBox
    Friend SmartShift, IgnMapSw, LatchingStop As New CheckBox
    Friend PortName As New TextBox
    Friend WithEvents ReadButton, WriteButton As New Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Text = "Ignition settings"
        ClientSize = New Size(890, 350)

        ' the four rows of the two ignition maps
        Dim angles1() As NumericUpDown = {Ign1Tps3Angle1, Ign1Tps3Angle2, Ign1Tps3Angle3, Ign1Tps3Angle4, Ign1Tps3Angle5, Ign1Tps3Angle6,
            Ign1Tps3Angle7, Ign1Tps3Angle8, Ign1Tps3Angle9, Ign1Tps3Angle10, Ign1Tps3Angle11, Ign1Tps3Angle12}
        Dim rpms1() As NumericUpDown = {Ign1Tps3Rpm1, Ign1Tps3Rpm2, Ign1Tps3Rpm3, Ign1Tps3Rpm4, Ign1Tps3Rpm5, Ign1Tps3Rpm6,
            Ign1Tps3Rpm7, Ign1Tps3Rpm8, Ign1Tps3Rpm9, Ign1Tps3Rpm10, Ign1Tps3Rpm11, Ign1Tps3Rpm12}
        Dim angles2() As NumericUpDown = {Ign2Tps3Angle1, Ign2Tps3Angle2, Ign2Tps3Angle3, Ign2Tps3Angle4, Ign2Tps3Angle5, Ign2Tps3Angle6,
            Ign2Tps3Angle7, Ign2Tps3Angle8, Ign2Tps3Angle9, Ign2Tps3Angle10, Ign2Tps3Angle11, Ign2Tps3Angle12}
        Dim rpms2() As NumericUpDown = {Ign2Tps3Rpm1, Ign2Tps3Rpm2, Ign2Tps3Rpm3, Ign2Tps3Rpm4, Ign2Tps3Rpm5, Ign2Tps3Rpm6,
            Ign2Tps3Rpm7, Ign2Tps3Rpm8, Ign2Tps3Rpm9, Ign2Tps3Rpm10, Ign2Tps3Rpm11, Ign2Tps3Rpm12}

        ' the ranges that device_mod's scaling gives
        SetRange(0, 6553.5D, 0.1D, StaticAngle) : SetRange(0, 6553.5D, 0.1D, angles1) : SetRange(0, 6553.5D, 0.1D, angles2)
        SetRange(0, 25500, 100, RevLimit, ShiftLight, PowerJet1OnRpm, PowerJet1OffRpm) : SetRange(0, 25500, 100, rpms1) : SetRange(0, 25500, 100, rpms2)
        SetRange(0, 2550, 10, DelayComp)
        SetRange(0, 255, 1, PulsesPerRev, IgnMap, IgnMap1Points, IgnMap2Points, ShiftKillTime)
        SetRange(-12.8D, 12.7D, 0.1D, Advance, Advance1, Advance2)

        AddRow("port", 10, 12, PortName, ReadButton, WriteButton)
        PortName.Width = 190 : ReadButton.Left = 300 : WriteButton.Left = 364
        ReadButton.Text = "Read" : WriteButton.Text = "Write"
        AddRow("static angle", 10, 50, StaticAngle)
        AddRow("rev limit", 10, 80, RevLimit)
        AddRow("delay comp", 10, 110, DelayComp)
        AddRow("pulse per rev", 10, 140, PulsesPerRev)
        AddRow("ign setting nr", 10, 170, IgnMap)
        AddRow("nr ign points", 300, 50, IgnMap1Points, IgnMap2Points)
        AddRow("shift light", 300, 80, ShiftLight)
        AddRow("kill time", 300, 110, ShiftKillTime)
        AddRow("smart shift", 300, 140, SmartShift)
        AddRow("ign sw", 300, 170, IgnMapSw)
        AddRow("advance", 590, 50, Advance)
        AddRow("advance 1", 590, 80, Advance1)
        AddRow("advance 2", 590, 110, Advance2)
        AddRow("power jet", 590, 140, PowerJet1OnRpm, PowerJet1OffRpm)
        AddRow("latching stop", 590, 170, LatchingStop)
        AddRow("ign angle #1", 10, 210, angles1)
        AddRow("ign rev #1", 10, 240, rpms1)
        AddRow("ign angle #2", 10, 280, angles2)
        AddRow("ign rev #2", 10, 310, rpms2)
    End Sub

    ' minimum, maximum and step of the boxes; a step below 1 shows one decimal
    Private Sub SetRange(ByVal minimum As Decimal, ByVal maximum As Decimal, ByVal increment As Decimal, ByVal ParamArray boxes() As NumericUpDown)
        For Each box As NumericUpDown In boxes
            box.Minimum = minimum : box.Maximum = maximum : box.Increment = increment
            If increment < 1 Then box.DecimalPlaces = 1
        Next box
    End Sub

    ' a label at x, y and its fields beside it
    Private Sub AddRow(ByVal label As String, ByVal x As Integer, ByVal y As Integer, ByVal ParamArray fields() As Control)
        Controls.Add(New Label With {.Text = label, .Location = New Point(x, y + 3), .AutoSize = True})
        For i As Integer = 0 To fields.Length - 1
            fields(i).SetBounds(x + 100 + i * 64, y, 62, 22)
            Controls.Add(fields(i))
        Next i
    End Sub

    ' a NumericUpDown whose Value follows each Text set: Mono's drops every other one
    Friend Class NumericBox
        Inherits NumericUpDown
        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            UserEdit = True
        End Sub
    End Class

End Class
