Imports PRMV81G2264
Imports Xunit

''' <summary>The twelve preamp tests that Initialize2 registers, run as the host runs them.</summary>
Public Class RegisteredTests
    Inherits LoadedPreamp

    ''' <summary>
    ''' Each chip ID is expected to be recorded as its hex text: 245 is F5 and maps to 4 channels,
    ''' 247 is F7 and maps to 2, and an unlisted ID such as 16 gives -1.
    ''' </summary>
    <Theory>
    <InlineData(245, "F5", 4)>
    <InlineData(247, "F7", 2)>
    <InlineData(16, "10", -1)>
    Public Sub IdentificationMapsTheChipIDToAChannelCount(ByVal chipID As Integer, ByVal hex As String, ByVal channels As Integer)
        Hdw.Readings("ChipID") = chipID
        Dim test = RunTest("Identification Tests")
        Assert.Equal({hex, channels}, {Result(test, "Chip ID (Hex)"), Result(test, "Channel Count")})
    End Sub

    ''' <summary>
    ''' One row has a fault in read mode and none in write mode, and the other row has the opposite.
    ''' This lets each result be checked on its own.
    ''' </summary>
    <Theory>
    <InlineData(1, 0, "OK", "OK")>
    <InlineData(0, 1, "FAIL", "FAIL")>
    Public Sub FaultTestChecksTheFaultLineInReadAndWriteModeAndRestores(ByVal readFault As Integer, ByVal writeFault As Integer, ByVal readResult As String, ByVal writeResult As String)
        Hdw.Readings("Fault.Mode1.OscOff") = readFault
        Hdw.Readings("Fault.Mode0.OscOn") = writeFault
        ' Presetting WFHDV to 1 makes the later assert show that the run writes WFHDV itself,
        ' rather than leaving the preset value.
        Plugin.WFHDV = 1
        Dim test = RunTest("Fault Tests")
        Assert.Equal({readResult, writeResult}, {Result(test, "Read Fault"), Result(test, "Write Fault")})
        ' Both rows expect a Fault Register of 0, whatever the two fault readings were.
        Assert.Equal(0, CInt(Result(test, "Fault Register")))
        Assert.Equal(1.0032, Plugin.WFHDV, 4)
        Assert.Equal(57, Reg(29))
    End Sub

    <Theory>
    <InlineData("DBHV Test", "DBHV ADC Code", 77, 77.0)>
    <InlineData("WFHD Test", "WFHD Resistance (Ohm)", 100, 80.0)>
    <InlineData("RFHD Test", "RFHD Resistance (Ohm)", 50, 40.0)>
    Public Sub AdcTestsRecordTheConvertedReading(ByVal id As String, ByVal name As String, ByVal adc As Integer, ByVal expected As Double)
        Hdw.Readings("ADC") = adc
        ' The test runs two cycles and reads only cycle 2, so it checks the record of a later
        ' cycle. DBHV keeps the ADC code as is, while WFHD and RFHD expect 0.8 times the code, so
        ' 100 becomes 80.
        Assert.Equal(expected, CDbl(Result(RunTest(id, 2), name, 2)), 4)
    End Sub

    <Theory>
    <InlineData("WFHA Test", "WFHA Resistance (Ohm)")>
    <InlineData("RFHA Test", "RFHA Resistance (Ohm)")>
    Public Sub LowGainTestsCorrectTheReadingForOffsetAndGain(ByVal id As String, ByVal name As String)
        ' The MR channel picks the suffix of the low-gain keys read next, so channel 2 uses the
        ' ".2" readings.
        Hdw.Readings("MRChannel") = 2
        Hdw.Readings("LowGain.2") = 0.35
        Hdw.Readings("LowGainOffset.2") = 5
        Hdw.Readings("ResistanceGain.2") = 1.5
        ' 160 * ((0.35 + 5 / 1000) * 2 * 1.5 - 0.506)
        Assert.Equal(89.44, CDbl(Result(RunTest(id), name)), 3)
    End Sub

    ''' <summary>
    ''' Resistance is expected to be voltage over bias: 101.5 / 3.2 = 31.71875. With zero bias, a
    ''' fixed 1000000 is recorded instead of a division.
    ''' </summary>
    <Theory>
    <InlineData(100, 3.2, 31.71875)>
    <InlineData(0, 0.0, 1000000.0)>
    Public Sub SensorTestRecordsBiasVoltageAndResistance(ByVal adc As Integer, ByVal bias As Double, ByVal resistance As Double)
        Hdw.Readings("ADC") = adc
        Dim test = RunTest("Sensor Tests")
        Assert.Equal(101.5, CDbl(Result(test, "Sensor Voltage (mV)")), 4)
        Assert.Equal(bias, CDbl(Result(test, "Sensor Bias (mA)")), 4)
        Assert.Equal(resistance, CDbl(Result(test, "Sensor Resistance")), 4)
        Assert.Equal(40.0F, Plugin.SensBias)
    End Sub

    <Theory>
    <InlineData(120, 120)>
    <InlineData(5, &H40)>
    Public Sub WriteResistanceDividesTheReadingByTheWriteCurrent(ByVal adc As Integer, ByVal reading As Integer)
        Hdw.Readings("ADC") = adc
        ' Presetting polarity to 1 lets the last assert check its value after a run that may
        ' change it.
        Host.SynthBoardParameters.WriteStopPolarity = 1
        ' A reading of 120 is divided as is, but a reading of 5 is expected to be replaced by &H40
        ' (64) before dividing.
        Assert.Equal(reading / 30.401, CDbl(Result(RunTest("Write Resistance Test"), "Write Resistance (Ohm)")), 4)
        Assert.Equal(1S, Host.SynthBoardParameters.WriteStopPolarity)
    End Sub

    <Fact>
    Public Sub VccTestsMeasureTheSupplyTotals()
        Hdw.Readings("Current.1") = 50
        Hdw.Readings("Current.4") = 20
        Dim test = RunTest("VCC Tests")
        ' The power totals are fixed multiples of the currents: 250 = 5 × 50 and -60 = -3 × 20.
        Assert.Equal({50.0, 20.0, 250.0, -60.0},
                     {"Icc Total (mA)", "Iee Total (mA)", "Pcc Total (mW)", "Pee Total (mW)"}.Select(Function(n) CDbl(Result(test, n))))
    End Sub

    <Theory>
    <InlineData(0, 1, "OK")>
    <InlineData(1, 1, "Fail")>
    <InlineData(0, 0, "Fail")>
    Public Sub LowFrequencyPassWantsNoFaultWithTheOscillatorOnAndOneWithItOff(ByVal faultOn As Integer, ByVal faultOff As Integer, ByVal expected As String)
        Hdw.Readings("Fault.Mode0.OscOn") = faultOn
        Hdw.Readings("Fault.Mode0.OscOff") = faultOff
        ' This calls LowFrequencyPass directly on the one registered VCCTests, bypassing RunTest.
        ' Single fails if there is not exactly one.
        Assert.Equal(expected, Host.StaticTests.Tests.OfType(Of VCCTests).Single().LowFrequencyPass())
        Assert.Equal(1S, Hdw.PrWrRdMode)
    End Sub

    <Fact>
    Public Sub PassiveComponentTestsReadTheSupplyCapacitances()
        Hdw.Readings("CapToGnd.19") = 8.3
        Hdw.Readings("CapToGnd.23") = 8.1
        Dim test = RunTest("Passive Component Tests")
        ' The readings come back as Single values, so the expected array uses Single literals.
        Assert.Equal({8.3F, 8.1F}, {Result(test, "VCC Cap (uF)"), Result(test, "VEE Cap (uF)")})
        Assert.False(Hdw.PtPtMode)
    End Sub

    <Fact>
    Public Sub TempTestReadsPin13ToGround()
        Hdw.Readings("PinToGnd.13") = 1200
        Assert.Equal(1200.0F, Result(RunTest("Temp Resistance"), "Temp Resistance (Ohm)"))
    End Sub

    <Fact>
    Public Sub ATestThatThrowsShowsItsMessageAndStillRestoresThePreamp()
        Hdw.Readings("MRChannel") = 2
        Plugin.RFHDV = 1
        Dim test As Quasi97.Test = Nothing
        ' The test is assigned inside the lambda so it stays reachable after Answer returns the
        ' messages shown during the run.
        Dim shown = Quasi97.MessageBoxOperator.Answer(Sub() test = RunTest("RFHA Test"))
        Assert.StartsWith("[Execute] The tester has no reading for LowGain.2.", Assert.Single(shown))
        ' The thrown error leaves no recorded results.
        Assert.Empty(CType(test.colResults(1), Quasi97.Results).Values)
        ' Even after the failure, registers 31 and 40 and RFHDV must hold these values instead of
        ' the values set before the run.
        Assert.Equal({2, 57}, {Reg(31), Reg(40)})
        Assert.Equal(1.0032, Plugin.RFHDV, 4)
    End Sub
End Class
