Imports PRMV81G2264
Imports Xunit

Public Class LoadRefusals
    ''' <summary>
    ''' Each case names a host or hardware version that Initialize2 must refuse. Answer returns
    ''' every message box text, so the one-element array demands exactly one message, and the empty
    ''' lists show that nothing was registered, powered or filled.
    ''' </summary>
    <Theory>
    <InlineData("7.20.9", 3, "Quasi97 version 7.21.0 or later is needed.")>
    <InlineData("7.21.0", 2, "Preamp requires QST2002 USB system to run.")>
    Public Sub LoadStopsWithAMessageOnAnOldHostOrTester(ByVal version As String, ByVal hardware As Integer, ByVal message As String)
        Dim host As New Quasi97.Application With {.AppVersion = version}
        host.QSTHardware.Readings("HardwareVersion") = hardware
        Dim plugin As New Preamp
        Assert.Equal({message}, Quasi97.MessageBoxOperator.Answer(Sub() plugin.Initialize2(host)))
        Assert.Empty(host.StaticTests.Tests)
        Assert.Empty(host.QSTHardware.Supplies)
        Assert.Empty(plugin.RDxRDyGainARR)
    End Sub
End Class

Public Class PreampTests
    Inherits LoadedPreamp

    <Fact>
    Public Sub LoadRegistersTestsPinsSuppliesGainsAndStressEvents()
        ' The twelve IDs are in registration order, matching the 4 system and 8 head tests counted
        ' next.
        Assert.Equal({"Identification Tests", "Fault Tests", "DBHV Test", "WFHD Test", "RFHD Test", "WFHA Test", "RFHA Test",
                      "Sensor Tests", "Write Resistance Test", "VCC Tests", "Passive Component Tests", "Temp Resistance"},
                     Host.StaticTests.Tests.Select(Function(t) CType(t, PreampBaseNET.iPreampTest).ID))
        Assert.Equal(4, Host.SystemTests.Count)
        Assert.Equal(8, Host.HeadTests.Count)
        Assert.Equal(17, Host.PinArray.Count)
        Assert.Equal(3, Host.PinExceptArray.Count)
        Assert.Equal({5.0F, 0.0F, -3.0F}, {Hdw.Supplies(1), Hdw.Supplies(2), Hdw.Supplies(4)})
        Assert.Equal({2.512F, 3.981F, 6.31F, 10.0F, 15.849F, 25.119F, 39.811F, 63.096F}, Plugin.RDxRDyGainARR)
        Assert.Equal({0, 1, 0}, {CInt(Hdw.MiscIOValue), Hdw.PrWrRdMode, Hdw.BiasEnable})
        Assert.Equal({"Write FHD V", "Read FHD V", "FHD Enable", "Sensor Enable", "Sensor Bias (mV)", "Read FHD P (mW)", "Write FHD P (mW)"},
                     Host.CustomStressParameters.Events.Select(Function(e) e.Name))
    End Sub

    <Fact>
    Public Sub PowerUpClearsTheRegistersAndWritesTheSettingsBack()
        Plugin.HeadSelect = 2
        Plugin.PreampRdxRdyGain = 10
        Plugin.WriteCurrent = 40
        Plugin.ReadBias = 0.5
        Plugin.FHDEN = 1
        Plugin.WFHDV = 1
        Plugin.RFHDV = 2
        For Each addr In {17, 18, 21, 23, 29, 31, 40, 45}
            Plugin.InterfaceObj.SetRegister(addr, &H77)
        Next
        Plugin.PowerUp()
        ' Gain 10 is table index 3, and 3 << 5 = &H60 plus head 2 gives &H62. 40 mA gives 36, 0.5
        ' gives 55, 1 V gives 57 and 2 V gives 114, and the planted &H77 is gone from every
        ' register.
        Assert.Equal({&H62, 36, 55, &H31, 57, 2, 114, 0, &HFF, &H40},
                     {Reg(17), Reg(18), Reg(21), Reg(23), Reg(29), Reg(31), Reg(40), Reg(45), Reg(26), Reg(43)})
        Assert.Equal(0, Hdw.MiscIOValue)
    End Sub

    <Fact>
    Public Sub PowerUpWithoutTheDaughterCardStopsWritesAndVetoesStartsUntilPowerDown()
        Hdw.Readings("DaughterCard") = 0
        Dim shown = Quasi97.MessageBoxOperator.Answer(Sub() Plugin.PowerUp())
        Assert.Contains("daughter card", Assert.Single(shown))
        ' With no daughter card, register 23 bit 0 stays clear and register 18 keeps 27, the code
        ' of 30 mA, rather than taking 60 mA's code. Start is cleared so runs are vetoed until
        ' PowerDown.
        Assert.Equal(0, Reg(23) And 1)
        Plugin.WriteCurrent = 60
        Assert.Equal(27, Reg(18))
        Assert.False(Host.QuasiParameters.StartRun())
        Assert.False(Host.QuasiParameters.Start)
        Plugin.PowerDown()
        Assert.True(Host.QuasiParameters.StartRun())
    End Sub

    <Fact>
    Public Sub PowerDownClearsThePowerBit()
        Plugin.InterfaceObj.SetRegister(39, 3)
        Plugin.PowerDown()
        ' Only bit 0 is cleared: 3 becomes 2.
        Assert.Equal(2, Reg(39))
        Assert.True(Host.QuasiParameters.StartRun())
    End Sub

    <Fact>
    Public Sub HeadSelectKeepsTheGainAndWritesTheReadBiasBack()
        Plugin.PreampRdxRdyGain = 10
        Plugin.InterfaceObj.SetRegister(21, 0)
        Plugin.HeadSelect = 3
        Assert.Equal(&H63, Reg(17))
        Assert.Equal(1, Reg(21))
    End Sub

    <Fact>
    Public Sub GainWritesItsTableIndexAboveTheHead()
        Plugin.HeadSelect = 1
        Plugin.PreampRdxRdyGain = 63.096
        ' 63.096 is index 7, and 7 << 5 = &HE0 plus head 1 gives &HE1. 10.5 is not in the table
        ' and lands on 10.0, index 3, giving &H61.
        Assert.Equal(&HE1, Reg(17))
        Assert.Equal(63.096F, Plugin.PreampRdxRdyGain)
        Plugin.PreampRdxRdyGain = 10.5
        Assert.Equal(&H61, Reg(17))
        Assert.Equal(10.0F, Plugin.PreampRdxRdyGain)
    End Sub

    <Fact>
    Public Sub ReadBiasRoundsToItsCodeAndZeroesBelowTheMinimum()
        Plugin.ReadBias = 0.1
        ' The pairs fit 0.09 plus 0.0075 per code: code 1 reads 0.0975 and code 255 is 2.0025.
        ' 0.05 lies below code 0 and writes 0.
        Assert.Equal(1, Reg(21))
        Assert.Equal(0.0975, Plugin.ReadBias, 6)
        Plugin.ReadBias = 2.0025
        Assert.Equal(255, Reg(21))
        Plugin.ReadBias = 0.05
        Assert.Equal(0, Reg(21))
        Assert.Equal(0.0, Plugin.ReadBias)
    End Sub

    <Fact>
    Public Sub WriteCurrentRoundsToItsCodeAndZeroesBelowTheMinimum()
        Plugin.WriteCurrent = 67.949
        ' These fit about 2.24 plus 1.043 mA per code: 30 mA gives 27, read back as 30.401.
        Assert.Equal(63, Reg(18))
        Plugin.WriteCurrent = 30
        Assert.Equal(27, Reg(18))
        Assert.Equal(30.401, Plugin.WriteCurrent, 6)
        Plugin.WriteCurrent = 1
        Assert.Equal(0, Reg(18))
        Assert.Equal(0.0, Plugin.WriteCurrent)
    End Sub

    <Fact>
    Public Sub FaultBehaviourModeSwitchesAbhvMiscIOAndIdle()
        Plugin.Fault_BHV_Mode(1)
        Assert.Equal({&H40, 1, 1}, {Reg(31), Hdw.MiscIOValue, Reg(23) And 1})
        Plugin.Fault_BHV_Mode(0)
        Assert.Equal({2, 0, 1}, {Reg(31), Hdw.MiscIOValue, Reg(23) And 1})
        Plugin.FeatureVector = 1
        Plugin.PreampABHV(True)
        Assert.Equal(12, Reg(31))
        Plugin.IdleMode(1)
        Assert.Equal(0, Reg(23) And 1)
        Plugin.InterfaceObj.SetRegister(24, &HFF)
        Plugin.ClearFaultRegister()
        Assert.Equal(0, Reg(24))
    End Sub

    <Fact>
    Public Sub HeaterVoltagesRoundToTheirCodesInVoltageMode()
        Plugin.WFHDP = 50
        Plugin.FHDEN = 1
        Plugin.WFHDV = 1
        Plugin.RFHDV = 4.488
        ' Setting a voltage after a power clears register 30 bit 0. Codes fit 0.0176 V each: 1 V
        ' gives 57, read back as 57 × 0.0176 = 1.0032, and 4.488 V gives 255.
        Assert.Equal({&H20, 57, 255, 0}, {Reg(23) And &H20, Reg(29), Reg(40), Reg(30) And 1})
        Assert.Equal(1.0032, Plugin.WFHDV, 4)
        Plugin.WFHDV = -1
        Assert.Equal(0, Reg(29))
        Assert.Equal(0.0F, Plugin.WFHDV)
    End Sub

    <Fact>
    Public Sub HeaterPowersUseTheFineRangeUpTo102AndTheCoarseOneAbove()
        Plugin.WFHDP = 50
        ' With register 43 bit 2 set, 0.4 mW per code gives 50 → 125 and a top of 102. Without it,
        ' 0.8 per code gives 150 → 188 (150.4) and 300 → 255 (204).
        Assert.Equal({125, 4, 1}, {Reg(29), Reg(43) And 4, Reg(30) And 1})
        Plugin.RFHDP = 150
        Assert.Equal({188, 0}, {Reg(40), Reg(43) And 4})
        Assert.Equal(150.4, Plugin.RFHDP, 4)
        Plugin.WFHDP = 300
        Assert.Equal(255, Reg(29))
        Assert.Equal(204.0, Plugin.WFHDP, 4)
    End Sub

    <Fact>
    Public Sub SensorBiasUsesTwoRangesAndClampsToItsLimits()
        Plugin.SensEN = 1
        Plugin.SensBias = 100
        ' The codes fit bit 7 following SensEN and bit 6 choosing the range. Below, 40 + 4.1 mV
        ' per code gives 15 → 101.5; above, 60 + 6.19 gives 55 → 400.45.
        Assert.Equal(&H8F, Reg(34))
        Assert.Equal(101.5, Plugin.SensBias, 4)
        Plugin.SensBias = 400
        Assert.Equal(&HF7, Reg(34))
        Assert.Equal(400.45, Plugin.SensBias, 4)
        Plugin.SensEN = 0
        Plugin.SensBias = 302.4
        Assert.Equal(&H3F, Reg(34))
        Assert.Equal(298.3, Plugin.SensBias, 4)
        Plugin.SensBias = 500
        Assert.Equal(&H7F, Reg(34))
        Assert.Equal(449.97, Plugin.SensBias, 4)
        Plugin.SensBias = 0
        Assert.Equal(0, Reg(34))
        Assert.Equal(40.0F, Plugin.SensBias)
    End Sub

    <Fact>
    Public Sub RegisterWritesAndReadsGoThroughTheChipsFrames()
        Dim io = Plugin.InterfaceObj
        io.SetRegister(&H2A, &H5A)
        Assert.Equal(&H5A, Reg(&H2A))
        ' &H5A And &H38 is &H18, which shifted down 3 gives 3. Setregbits keeps the low nibble &HA
        ' and puts 3 above it, giving &H3A.
        Assert.Equal(&H5A, CInt(io.GetRegister(&H2A)))
        Assert.Equal(3, CInt(io.GetRegBits(&H2A, &H38)))
        io.Setregbits(&H2A, &HF0, 3)
        Assert.Equal(&H3A, Reg(&H2A))
    End Sub

    <Fact>
    Public Sub RegisterImageReadsRegisters10To5F()
        Hdw.Readings("ChipID") = 245
        Hdw.Readings("ADC") = 7
        Dim table As New DataTable
        table.Columns.Add()
        table.Columns.Add()
        CType(Plugin.InterfaceObj, clsPreampIO).ReadRegImgNET(table)
        Dim grid As New Quasi97.Grid
        Plugin.InterfaceObj.ReadRegImg(grid)
        ' Addresses &H10 to &H5F make 80 rows, in hex without leading zeros. Address 16 answers
        ' the ChipID reading (245 = &HF5) and 27 (&H1B) the ADC reading.
        Assert.Equal(80, table.Rows.Count)
        Assert.Equal({"10", "F5", "1A", "FF", "1B", "7", "5F", "0"},
                     {table.Rows(0)(0), table.Rows(0)(1), table.Rows(10)(0), table.Rows(10)(1), table.Rows(11)(0), table.Rows(11)(1), table.Rows(79)(0), table.Rows(79)(1)})
        For i = 0 To 79
            Assert.Equal({table.Rows(i)(0), table.Rows(i)(1)}, {grid.value(i, 0), grid.value(i, 1)})
        Next
    End Sub

    <Fact>
    Public Sub StoringStressParamsHandsTheHostSevenDistinctIDs()
        Plugin.RunStress(Preamp.StressMode.strStoreParams, 0, "")
        Assert.Equal(7, Host.CustomStressParameters.CurrentParamLayer.Params.Select(Function(p) p.Key).Distinct().Count())
    End Sub

    <Fact>
    Public Sub RunStressSetsOnlyItsEventsPropertyAndHandsBackTheOldValue()
        Plugin.WFHDV = 1
        Dim value = "1"
        Plugin.RunStress(Preamp.StressMode.strRunStress, Host.CustomStressParameters.FindEventID("FHD Enable"), value)
        Assert.Equal(&H20, Reg(23) And &H20)
        ' The new setting 1 goes in and the previous FHD enable, 0, comes back through the ByRef
        ' value.
        Assert.Equal("0", value)
        Assert.Equal(1.0032, Plugin.WFHDV, 4)
    End Sub

    <Fact>
    Public Sub ValidateStressParamAcceptsZeroAndTheRangeOnly()
        Dim id = Host.CustomStressParameters.FindEventID("Sensor Bias (mV)")
        Dim valid(2) As Boolean
        Dim values = {"0", "200", "456.2"}
        For i = 0 To 2
            Plugin.ValidateStressParam(id, values(i), valid(i))
        Next
        ' 456.2 lies above 449.97, the highest sensor bias reached above.
        Assert.Equal({True, True, False}, valid)
    End Sub

    <Fact>
    Public Sub DefaultAbhvOffsetIs100WithoutCurrentSense()
        Dim offsets As New List(Of Object)
        For Each feature In {0, 1}
            Plugin.FeatureVector = feature
            Dim table As New DataTable
            table.Columns.Add()
            table.Rows.Add(7)
            Plugin.PreampControlEventNET("Default ABHV Offset", table)
            offsets.Add(table.Rows(0)(0))
        Next
        Assert.Equal({"100", "7"}, offsets)
    End Sub
End Class
