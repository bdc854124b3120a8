Imports PreampBaseNET
Imports Quasi97
Imports System.Math
Imports System.Windows.Forms
Public Class Preamp
    Inherits PreampBaseNET.clsPreampBase

    Const ErrModID As String = "Preamp: "
    ''' <summary>
    ''' Starts True. PowerUp clears it when the daughter-card check fails, and both the start
    ''' handler and PowerDown read it.
    ''' </summary>
    Friend daughterCardCheckFlag As Boolean = True
#Region "Fault_BHV_Mode"
    Public Sub ClearFaultRegister()
        ' Writes 0 to all eight bits of register 24.
        pIO.SetRegBits(24, &HFF, 0)
    End Sub

#End Region

#Region "Idle Mode"
    ''' <summary>
    '''   Provides the function of putting the preamp either in Idle mode (mode = 0) or to turn off Idle (mode = not 0).
    ''' </summary>
    ''' <param name="mode">This parameter takes the values of 0 = Disable Idle mode or 1 = Enable Idle mode</param>
    ''' <remarks>Assuming Fault_BHV_Mode = 0, IdleMode = 1. In Idle mode, inverse of IC1-10 is available on U14.</remarks>
    Public Sub IdleMode(ByRef mode As Short)
        ' Bit 0 of register 23 is set first, so a nonzero mode always drives it from 1 to 0. A
        ' nonzero mode leaves the bit at 0; zero leaves it at 1.
        pIO.SetRegBits(23, &H1, 1)
        If mode <> 0 Then
            pIO.SetRegBits(23, &H1, 0)
        Else
            pIO.SetRegBits(23, &H1, 1)
        End If
    End Sub
#End Region

#Region "Fault_BHV_Mode"
    ''' <summary>
    '''Provides the function of setting the Fault_BHV_Mode of the preamp. Putting the preamp in either Idle mode (mode = 0) or to turning off Idle (mode = not 0).
    ''' </summary>
    ''' <param name="mode">This parameter takes the values of 0 = Disable Idle mode or not 0 = Enable Idle mode</param>
    ''' <remarks>Putting D_K into Fault_BHV_Mode vs Disabling D_K from Fault_BHV_Mode.</remarks>
    Public Sub Fault_BHV_Mode(ByRef mode As Short)
        ' Only 0 and 1 have an effect; any other mode changes nothing. Mode 0 pairs
        ' PreampABHV(True) with MiscIO 0.
        Select Case mode
            Case 0
                '* Disable Fault_BHV_Mode
                PreampABHV(True)
                'MiscIO 0 to enable Preamp
                Hdw.MiscIO(CShort(0))
            Case 1
                '* Enable Fault_BHV_Mode of the preamp
                PreampABHV(False)
                'MiscIO 1 to disable Preamp Fault Behavior
                Hdw.MiscIO(CShort(1))
            Case Else
        End Select
    End Sub
#End Region


    Public Sub New()
        ID = "MV81G2264"

        mvarWriteCurrent = 30.0#
        mvarReadBias = 0.1
        mvarHeadSelect = 0
        WriteCurrentMax = 67.949
        WriteCurrentMin = 2.24
        WriteCurrentRes = 1.043
        ReadBiasMin = 0.09
        ReadBiasMax = 2.0025
        ReadBiasRes = 0.0075
        NumberOfHeads = 4

        ' Create the global reference to the preamp.
        Pr = Me

        pIO = New clsPreampIO ' to handle data write/read

        With ExternalEventNames(ExtEventNames.eenRFHDV)
            .EventName = "Read FHD V"
            ' AvailList holds strings, so the Single limits are converted on assignment.
            ReDim .AvailList(1)
            .AvailList(0) = Pr.FHDVMin
            .AvailList(1) = Pr.FHDVMax
            .RestrictedChoice = False
        End With
        With ExternalEventNames(ExtEventNames.eenWFHDV)
            .EventName = "Write FHD V"
            ReDim .AvailList(1)
            .AvailList(0) = Pr.FHDVMin
            .AvailList(1) = Pr.FHDVMax
            .RestrictedChoice = False
        End With
        With ExternalEventNames(ExtEventNames.eenFHDEN)
            .EventName = "FHD Enable"
            ReDim .AvailList(1)
            .AvailList(0) = 0
            .AvailList(1) = 1
            .RestrictedChoice = True
        End With
        With ExternalEventNames(ExtEventNames.eenSensBias)
            .EventName = "Sensor Bias (mV)"
            ReDim .AvailList(1)
            .AvailList(0) = Pr.SensBiasMin
            .AvailList(1) = Pr.SensBiasMax
            .RestrictedChoice = False
        End With
        With ExternalEventNames(ExtEventNames.eenSensEN)
            .EventName = "Sensor Enable"
            ReDim .AvailList(1)
            .AvailList(0) = 0
            .AvailList(1) = 1
            .RestrictedChoice = True
        End With
        With ExternalEventNames(ExtEventNames.eenRFHDP)
            .EventName = "Read FHD P (mW)"
            ReDim .AvailList(1)
            .AvailList(0) = Pr.FHDPMin
            .AvailList(1) = Pr.FHDPMax
            .RestrictedChoice = False
        End With
        With ExternalEventNames(ExtEventNames.eenWFHDP)
            .EventName = "Write FHD P (mW)"
            ReDim .AvailList(1)
            .AvailList(0) = Pr.FHDPMin
            .AvailList(1) = Pr.FHDPMax
            .RestrictedChoice = False
        End With
    End Sub

    ''' <summary>
    ''' Initializes the preamp.  This includes adding tests, seting pins, etc.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Initialize2(ByRef qsPtr As Object)
        Dim colHdPinsNET As New List(Of PinArrayItem)
        Dim colHdPinExceptionsNET As New List(Of PinArrayExceptItem)

        Try
            InitPinArray(colHdPinsNET, colHdPinExceptionsNET)

            'Get a reference to the software.

            qst = Nothing
            qst = qsPtr

            Dim st = qst.StaticTests
            st.colResultNames = Nothing

            Try
                ' Failures while registering stress events are ignored so that initialization
                ' continues.
                RegisterMyStressEvents(True)
            Catch ex As Exception
            End Try

            '* Initialize Software References
            'Get a reference to the hardware.

            Hdw = qst.QSTHardware

            Dim AppVersionArr() As String
            Try
                AppVersionArr = Split(qst.AppVersion, ".")
            Catch ex As Exception
                ReDim AppVersionArr(2)
                AppVersionArr(0) = 0
                AppVersionArr(1) = 0
                AppVersionArr(2) = 0
            End Try

            ' The version is folded into one number, major*100 + minor + patch/10000. "7.21.0"
            ' gives 721 and passes, while "7.20.9" gives 720.0009 and fails. Exiting here leaves
            ' the tests, supplies and gain table unset.
            If Val(AppVersionArr(0)) * 100 + Val(AppVersionArr(1)) + Val(AppVersionArr(2)) / 10000 < 721 Then
                MsgBox("Quasi97 version 7.21.0 or later is needed.")
                Exit Sub
            End If

            'Check that this DLL is being run on the current system
            Const PR_MIN_HDW_VER As HardwareVersionEnum = HardwareVersionEnum.HVer2002USB
            If Not Hdw.ValidateHardwareVersion(PR_MIN_HDW_VER) Then
                MsgBox("Preamp requires QST2002 USB system to run.")
                Exit Sub
            End If

            ''' HD List ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            colHdTestsNET.Clear()
            ColSystemTestsNET.Clear()

            ' Tests are added in this order, split between the system-level list and the per-head
            ' list.
            Call clsPrTemplate.AddTest(ColSystemTestsNET, st, New IdentificationTests)
            Call clsPrTemplate.AddTest(colHdTestsNET, st, New FaultTests)
            Call clsPrTemplate.AddTest(colHdTestsNET, st, New DBHVTest)
            Call clsPrTemplate.AddTest(colHdTestsNET, st, New WFHDTest)
            Call clsPrTemplate.AddTest(colHdTestsNET, st, New RFHDTest)
            Call clsPrTemplate.AddTest(colHdTestsNET, st, New WFHATest)
            Call clsPrTemplate.AddTest(colHdTestsNET, st, New RFHATest)
            Call clsPrTemplate.AddTest(colHdTestsNET, st, New SensorTests)
            Call clsPrTemplate.AddTest(colHdTestsNET, st, New WriterResistance)

            Call clsPrTemplate.AddTest(ColSystemTestsNET, st, New VCCTests)
            Call clsPrTemplate.AddTest(ColSystemTestsNET, st, New PassiveCompTests)
            Call clsPrTemplate.AddTest(ColSystemTestsNET, st, New TempTest)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            ' Initialize the external preamp interface.
            PRExt.Initialize3(qst, colHdPinsNET, colHdPinExceptionsNET, ColSystemTestsNET, colHdTestsNET)

            'Set any required initial settings for the hardware.
            V1Volt = 5

            'DC power supplies
            V2Volt = 0.0#
            V4Volt = -3
            ' Supplies 1, 2 and 4 are set to 5 V, 0 V and -3 V.
            Hdw.SetVoltReg(1, V1Volt)
            Hdw.SetVoltReg(2, V2Volt)
            Hdw.SetVoltReg(4, V4Volt)

            'Set up the resistor gain array.
            RDxRDyGainARR.Clear()
            ' The order of entries is the register code, 0 to 7. Each entry is 10^(dB/20) for 8 to
            ' 36 dB in 4 dB steps; for example, 10.0 is 20 dB.
            RDxRDyGainARR.Add(2.512)
            RDxRDyGainARR.Add(3.981)
            RDxRDyGainARR.Add(6.31)
            RDxRDyGainARR.Add(10.0#)
            RDxRDyGainARR.Add(15.849)
            RDxRDyGainARR.Add(25.119)
            RDxRDyGainARR.Add(39.811)
            RDxRDyGainARR.Add(63.096)

            ' Preamp Fault Behavior
            Hdw.MiscIO(CShort(0))
            ' P/R Selection
            Hdw.PrWrRdMode = PRRD

            'Set any required initial settings for the hardware.


            '*TurnOff Preamp Bias
            Hdw.BiasEnable = 0

            ' Captured only after all of the setup above.
            SavePreampGain = Pr.PreampGain
        Catch ex As Exception
            ExceptionHandler("Initialize2", ex, ErrModID)
        End Try
    End Sub

    ''' <summary>
    ''' Called when the software starts up and after the QST board is initialized and all other set up done.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub PowerUp()
        Dim i As Short
        If Not MyBase.PowerUpValidateDTCard() Then
            ' When the card check fails, this handler vetoes every later start. PowerDown removes
            ' it only while daughterCardCheckFlag is False, so the flag and the handler must
            ' change together.
            AddHandler CType(qst, Quasi97.Application).QuasiParameters.StartStopDeviceTerminate, AddressOf StartStopDeviceTerminateCleanup
            pIO.SetRegBits(23, &H1, 0)
            daughterCardCheckFlag = False
            MessageBox.Show("There was a problem configuring your daughter card. If the problem persists, contact Fabrikam Support.")
            Exit Sub
        Else
            daughterCardCheckFlag = True
        End If
        ' P/R Selection
        Hdw.PrWrRdMode = PRRD
        Hdw.BiasEnable = 0
        '** Clear IC2 register
        For i = 16 To 48
            pIO.SetRegBits(i, &HFF, 0)
        Next i
        '** Clear IC4 register
        For i = 58 To 61
            pIO.SetRegBits(i, &HFF, 0)
        Next i

        '** Clear IC5 register
        For i = 64 To 85
            pIO.SetRegBits(i, &HFF, 0)
        Next i

        'Disable Sensor Heater Enable (reg 2B h)
        pIO.SetRegBits(43, &H60, 2)

        Dim AppVersionArr() As String
        Try
            AppVersionArr = Split(qst.AppVersion, ".")
        Catch ex As Exception
            ReDim AppVersionArr(2)
            AppVersionArr(0) = 0
            AppVersionArr(1) = 0
            AppVersionArr(2) = 0
        End Try

        ' Same version rule as in Initialize2: "7.21.0" gives 721. Returning here skips the idle,
        ' head, write current and bias setup below.
        If Val(AppVersionArr(0)) * 100 + Val(AppVersionArr(1)) + Val(AppVersionArr(2)) / 10000 < 721 Then
            MsgBox("Quasi97 version 7.21.0 or later is needed.")
            Exit Sub
        End If

        'Check that this DLL is being run on the current system
        Const PR_MIN_HDW_VER As HardwareVersionEnum = HardwareVersionEnum.HVer2002USB
        If Not Hdw.ValidateHardwareVersion(PR_MIN_HDW_VER) Then
            MsgBox("Preamp requires QST2002 USB system to run.")
            Exit Sub
        End If

        ' -1 leaves bit 0 of register 23 at 0. IdleMode(0) further down sets it back to 1 once
        ' head, write current and gain are loaded.
        IdleMode(-1)    '* Put the preamp into Idle mode after being powered up
        pIO.SetRegBits(26, &HFF, &HFF)
        '* Sense Writer & Short Reader
        'Sense Writer = 0
        'Short Reader = 1
        'IC4_V2
        pIO.SetRegBits(23, &H40, 0)
        '!! Validate Initialization Setup  !!!!!!!!!!!!!!!!!!
        pIO.SetRegBits(20, &H3, 1)
        ' When FeatureVector bit 0 is clear, bit &H10 of register 23 is set; when it is set, that
        ' bit is cleared.
        If ((Pr.FeatureVector) And 1) <> 1 Then
            pIO.SetRegBits(23, &H10, 1)
        Else
            pIO.SetRegBits(23, &H10, 0)
        End If

        '********************************************************************************************************************************************************
        '1)  Preamp Write Current
        '2)  Preamp Read Bias
        '3)  Preamp Head Select
        '********************************************************************************************************************************************************
        '* initialize selected head
        HeadSelect = mvarHeadSelect

        ' Preamp Write Current
        WriteCurrent = mvarWriteCurrent
        ' Zero is not in the gain table, so the gain is reapplied only after one has been set.
        If mvarPreampRdxRdyGain <> 0 Then
            PreampRdxRdyGain = mvarPreampRdxRdyGain
        End If
        IdleMode(0)
        ' These self-assignments push the cached values into the registers cleared above. WFHDV
        ' and RFHDV also put register 30 back into voltage mode.
        FHDEN = FHDEN
        WFHDV = WFHDV
        RFHDV = RFHDV
        ReadBias = mvarReadBias
        '* Turn ON Preamp Fault Behavior Mode
        Fault_BHV_Mode(0)

    End Sub

    ''' <summary>
    ''' Turns off all power to the preamp.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub PowerDown()
        'Turn All Power OFF
        pIO.SetRegBits(39, &H1, 0)

        If daughterCardCheckFlag = False Then
            ' Pairs with the AddHandler in PowerUp, which runs only when the card check failed.
            RemoveHandler CType(qst, Quasi97.Application).QuasiParameters.StartStopDeviceTerminate, AddressOf StartStopDeviceTerminateCleanup
        End If
    End Sub

    ''' <summary>
    ''' Provides a method to select the currently active head.
    ''' </summary>
    ''' <value>A 4 bit hex value equal to the binary value of the currently selected head.</value>
    ''' <returns>The currently selected head (0 to NumberofHeads - 1).</returns>
    ''' <remarks>This can be set to any 4 bit hex value, but it there are 4 heads, 
    ''' thus 4 valid head numbers (0-3), only head numbers 0-3 is allowed.</remarks>
    Public Overrides Property HeadSelect() As Short
        Get
            HeadSelect = mvarHeadSelect
        End Get
        Set(ByVal Value As Short)
            mvarHeadSelect = Value

            ' Only the low four bits of register 17 change; the gain code under &HE0 is left as it
            ' is.
            pIO.SetRegBits(17, &HF, Value)

            If Pr.FeatureVector And &H1 Then
            End If
            ' Every head change writes the stored read bias back to register 21.
            Pr.ReadBias = mvarReadBias
        End Set
    End Property
    ''' <summary>
    ''' Sets the read-x/read-y gain of the preamp.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Property PreampRdxRdyGain() As Single
        Get
            PreampRdxRdyGain = mvarPreampRdxRdyGain
        End Get
        Set(ByVal Value As Single)
            Dim stIndex As Integer
            ' The table entry nearest Value is the gain set and stored. Its index, 0 to 7, becomes
            ' the code in the top three bits of register 17, whose low four bits hold the head
            ' number.
            stIndex = RDxRDyGainARR.IndexOf(RDxRDyGainARR.OrderBy(Function(gain) Math.Abs(gain - Value)).First())
            pIO.SetRegBits(17, &HE0, stIndex)
            mvarPreampRdxRdyGain = RDxRDyGainARR(stIndex)
        End Set
    End Property

    Public Overrides Property ReadBias() As Double
        Get
            ReadBias = mvarReadBias
        End Get
        Set(ByVal Value As Double)
            Dim tmpVal As Short

            ' Below the minimum, zero is both stored and written; the value is not clamped up to
            ' ReadBiasMin.
            If Value < ReadBiasMin Then
                mvarReadBias = 0
                tmpVal = 0
            Else
                ' CShort rounds to the nearest step. For example, 0.1 gives (0.1 - 0.09) / 0.0075
                ' = 1.33, so code 1 is written and 0.0975 is stored. ReadBiasMax 2.0025 gives code
                ' 255, the top of register 21's 8 bits.
                tmpVal = CShort((Value - ReadBiasMin) / ReadBiasRes)
                mvarReadBias = tmpVal * ReadBiasRes + ReadBiasMin
            End If
            pIO.SetRegBits(21, &HFF, tmpVal)
            If (Pr.FeatureVector And &H1) Then
            End If
        End Set
    End Property


    Public Overrides Property WriteCurrent() As Double
        Get
            WriteCurrent = mvarWriteCurrent
        End Get
        Set(ByVal Value As Double)

            Dim tmpVal As Short
            ' Preamp Write Current
            If Value < WriteCurrentMin Then
                mvarWriteCurrent = 0
                tmpVal = 0
            Else
                ' For example, 30 gives (30 - 2.24) / 1.043 = 26.6, so code 27 is written and
                ' 30.401 is stored. WriteCurrentMax 67.949 gives code 63, the largest value the
                ' mask &H3F holds.
                tmpVal = CShort((Value - WriteCurrentMin) / WriteCurrentRes)
                mvarWriteCurrent = tmpVal * WriteCurrentRes + WriteCurrentMin
            End If
            pIO.SetRegBits(18, &H3F, tmpVal)
        End Set
    End Property

    Public Overrides Sub PreampABHV(ByVal mode As Boolean)
        ' Preamp Fault Behavior
        If mode = True Then
            mvarPreampABHV = True
            ' FeatureVector bit 0 picks the value loaded into the low six bits of register 31: 2
            ' when the bit is clear, 12 when it is set.
            If ((Pr.FeatureVector) And 1) <> 1 Then
                pIO.SetRegBits(31, &H3F, 2)
            Else
                pIO.SetRegBits(31, &H3F, 12)
            End If
            IdleMode(0)
            pIO.SetRegBits(31, &H40, 0)
        Else
            mvarPreampABHV = False
            '* Disable A.B.H.V.
            pIO.SetRegBits(31, &H3F, 0)
            pIO.SetRegBits(31, &H40, 1)
            IdleMode(0)
        End If
    End Sub

    ''' <summary>
    ''' Seven slots, indices 0 to 6. eenFHDI is 7 and has no slot.
    ''' </summary>
    Private ExternalEventNames(6) As ExternalEvent

    Private Structure ExternalEvent
        Dim EventName As String
        Dim EventID As Short
        Dim AvailList() As String
        Dim RestrictedChoice As Boolean
        Dim ModID As String
    End Structure

    ''' <summary>
    ''' Registers each stress event with the host's stress parameters and keeps the ID the host
    ''' hands back, with this preamp's ID as ModID.
    ''' </summary>
    Private Sub RegisterMyStressEvents(ByVal register As Boolean)
        If Not register Then Exit Sub
        For i As Integer = 0 To UBound(ExternalEventNames)
            With ExternalEventNames(i)
                .ModID = ID
                .EventID = qst.CustomStressParameters.AddEvent(.EventName, .AvailList, .RestrictedChoice, .ModID)
            End With
        Next
    End Sub

    Public Enum StressMode As Integer
        strStoreParams = 1
        strReStoreParams = 2
        strRunStress = 3
    End Enum
    Private Enum ExtEventNames
        'Enter stress functions
        eenWFHDV
        eenRFHDV
        eenFHDEN
        eenSensEN
        eenSensBias
        eenRFHDP
        eenWFHDP
        eenFHDI
    End Enum
    ''' <summary>
    ''' This procedure should load all of the user-defined functions  
    ''' into the ExternalEventNames array.These functions will be stressed by 
    ''' QST98 itself and each function will be given an equal window of time during
    ''' the extended stress interval.
    ''' </summary>
    ''' <param name="mode">The StressMode.</param>
    ''' <param name="EventID">The array index# on which to GetorSet functions.</param>
    ''' <param name="StressParam">StressParameter</param>
    ''' <remarks></remarks>
    Public Overrides Sub RunStress(ByVal mode As Short, ByVal EventID As Short,
     ByRef StressParam As String)

        Dim tmpParam As String
        Dim v As Object


        Select Case mode
            ' Seven events are registered; FHDI has none.
            Case StressMode.strStoreParams
                ' Add user-defined stress function that will be available in the extended
                ' stress menu.
                v = qst.CustomStressParameters.CurrentParamLayer
                v.AddParam(ExternalEventNames(ExtEventNames.eenWFHDV).EventID, False)
                v.AddParam(ExternalEventNames(ExtEventNames.eenRFHDV).EventID, False)
                v.AddParam(ExternalEventNames(ExtEventNames.eenFHDEN).EventID, False)
                v.AddParam(ExternalEventNames(ExtEventNames.eenSensEN).EventID, False)
                v.AddParam(ExternalEventNames(ExtEventNames.eenSensBias).EventID, False)
                v.AddParam(ExternalEventNames(ExtEventNames.eenRFHDP).EventID, False)
                v.AddParam(ExternalEventNames(ExtEventNames.eenWFHDP).EventID, False)

            ' Nothing is needed here, since strRunStress already hands back the previous value.
            Case StressMode.strReStoreParams
            Case StressMode.strRunStress
                Select Case EventID

                    Case ExternalEventNames(ExtEventNames.eenWFHDV).EventID
                        'Set the requested User Event
                        tmpParam = Pr.WFHDV
                        Pr.WFHDV = StressParam
                        StressParam = tmpParam
                    Case ExternalEventNames(ExtEventNames.eenRFHDV).EventID
                        'Set the requested User Event
                        tmpParam = Pr.RFHDV
                        Pr.RFHDV = StressParam
                        StressParam = tmpParam
                    Case ExternalEventNames(ExtEventNames.eenFHDEN).EventID
                        'Set the requested User Event
                        tmpParam = Pr.FHDEN
                        Pr.FHDEN = StressParam
                        StressParam = tmpParam
                    Case ExternalEventNames(ExtEventNames.eenSensBias).EventID
                        'Set the requested User Event
                        tmpParam = Pr.SensBias
                        Pr.SensBias = StressParam
                        StressParam = tmpParam
                    Case ExternalEventNames(ExtEventNames.eenSensEN).EventID
                        'Set the requested User Event
                        tmpParam = Pr.SensEN
                        Pr.SensEN = CSng(StressParam)
                        StressParam = tmpParam
                    Case ExternalEventNames(ExtEventNames.eenRFHDP).EventID
                        'Set the requested User Event
                        tmpParam = Pr.RFHDP
                        Pr.RFHDP = StressParam
                        StressParam = tmpParam
                    Case ExternalEventNames(ExtEventNames.eenWFHDP).EventID
                        'Set the requested User Event
                        tmpParam = Pr.WFHDP
                        Pr.WFHDP = StressParam
                        StressParam = tmpParam
                End Select
        End Select

    End Sub

    Private mvarSoftBiasEnab As Short

    Public Overrides Sub SetSoftwareBECtrl(ByVal data As Short)
        '* Control Preamp Bias Enable 1
        Select Case data
            Case 1
            Case Else

        End Select
        ' This only records the value; no register is written.
        mvarSoftBiasEnab = data
    End Sub

    Public Overrides Sub ValidateStressParam(ByVal EventID As Short,
     ByRef StressParam As String, ByRef isValidParam As Boolean)

        Select Case EventID
            Case ExternalEventNames(ExtEventNames.eenWFHDV).EventID
                ' Zero is always accepted. FHDEN and SensEN have no case, so isValidParam keeps
                ' whatever the caller passed in.
                isValidParam = ((Val(StressParam) = 0) Or _
                 (Val(StressParam) >= FHDVMin And Val(StressParam) <= FHDVMax))
            Case ExternalEventNames(ExtEventNames.eenRFHDV).EventID
                isValidParam = ((Val(StressParam) = 0) Or _
                 (Val(StressParam) >= FHDVMin And Val(StressParam) <= FHDVMax))

            Case ExternalEventNames(ExtEventNames.eenSensBias).EventID
                isValidParam = ((Val(StressParam) = 0) Or _
                 (Val(StressParam) >= SensBiasMin And Val(StressParam) <= SensBiasMax))
            Case ExternalEventNames(ExtEventNames.eenRFHDP).EventID
                isValidParam = ((Val(StressParam) = 0) Or _
                 (Val(StressParam) >= FHDPMin And Val(StressParam) <= FHDPMax))
            Case ExternalEventNames(ExtEventNames.eenWFHDP).EventID
                isValidParam = ((Val(StressParam) = 0) Or _
                 (Val(StressParam) >= FHDPMin And Val(StressParam) <= FHDPMax))
        End Select
    End Sub

#Region "Head Heater Resistance Test (HHR) }"
    'IC5_FHD_ADD         &HEB        'FHD Enable  Reg[D0-D7]
    Private mvarFHDI As Integer
    Public Property FHDI() As Integer
        Get
            FHDI = mvarFHDI
        End Get
        Set(ByVal Value As Integer)

            mvarFHDI = Value
        End Set
    End Property
    Private mvarFHDEN As Short
    Public Property FHDEN() As Short
        Get
            FHDEN = mvarFHDEN
        End Get
        Set(ByVal value As Short)
            ' Bit &H20 of register 23. PowerUp writes the cached value back after clearing the
            ' registers.
            mvarFHDEN = value
            pIO.SetRegBits(23, &H20, value)
        End Set
    End Property
    Public ReadOnly Property FHDVMin() As Single
        Get
            FHDVMin = 0
        End Get
    End Property

    Public ReadOnly Property FHDVMax() As Single
        Get

            FHDVMax = 4.488
        End Get
    End Property
    Public ReadOnly Property FHDVInc() As Single
        Get

            FHDVInc = 0.0176
        End Get

    End Property
    Private mvarWFHDV As Single
    Public Property WFHDV() As Single
        Get
            WFHDV = mvarWFHDV
        End Get

        Set(ByVal Value As Single)
            Dim tmpVal As Short

            If Value < FHDVMin Then
                mvarWFHDV = 0
                tmpVal = 0
            Else
                ' FHDVMax 4.488 / 0.0176 = 255, so the full range fits in 8 bits. For example, 1.0
                ' V gives 56.8, code 57, stored 1.0032 V.
                tmpVal = CShort((Value - FHDVMin) / FHDVInc)
                mvarWFHDV = tmpVal * FHDVInc + FHDVMin
            End If
            ' Clearing bit 0 of register 30 selects voltage control. WFHDP and RFHDP set that same
            ' bit and write the same registers 29 and 40, so whichever property was set last
            ' decides what those registers mean.
            pIO.SetRegBits(30, 1, 0)
            pIO.SetRegBits(29, &HFF, tmpVal)

        End Set
    End Property
    Private mvarRFHDV As Single

    Public Property RFHDV() As Single
        Get
            RFHDV = mvarRFHDV

        End Get

        Set(ByVal Value As Single)
            Dim tmpVal As Short

            If Value < FHDVMin Then
                mvarRFHDV = 0
                tmpVal = 0
            Else
                tmpVal = CShort((Value - FHDVMin) / FHDVInc)
                mvarRFHDV = tmpVal * FHDVInc + FHDVMin
            End If
            ' Register 40 is shared with RFHDP; see the register 30 note in WFHDV.
            pIO.SetRegBits(30, 1, 0)
            pIO.SetRegBits(40, &HFF, tmpVal)
        End Set
    End Property
    Public ReadOnly Property FHDPMin() As Single

        Get
            FHDPMin = 0
        End Get
    End Property
    Public ReadOnly Property FHDPMax() As Single

        Get
            FHDPMax = 204
        End Get

    End Property
    Public ReadOnly Property FHDPInc() As Single

        Get
            FHDPInc = 0.4

        End Get
    End Property
    Private mvarWFHDP As Single

    Public Property WFHDP() As Single
        Get
            WFHDP = mvarWFHDP
        End Get

        Set(ByVal value As Single)
            Dim tmpVal As Short
            Const PARA_LO_INC = 0.8
            If value < Me.FHDPMin Then value = Me.FHDPMin
            If value > Me.FHDPMax Then value = Me.FHDPMax
            ' Up to 102 mW the step is 0.4 (102 / 0.4 = 255); above that the step is 0.8, so 204
            ' also lands on code 255. For example, 150 gives 187.5, which CShort rounds to the
            ' even value 188, storing 150.4. Bit 2 of register 43 records which step size is in
            ' use, and RFHDP writes the same bit.
            If value <= 102 Then
                tmpVal = CShort((value - Me.FHDPMin) / Me.FHDPInc)
                mvarWFHDP = tmpVal * Me.FHDPInc + Me.FHDPMin
                'IC5_FHP1 =1 High Range
                'IC5_FHP2 =0 Write Bias
                pIO.SetRegBits(43, 4, 1) 'D2
            Else
                tmpVal = CShort((value) / PARA_LO_INC)
                mvarWFHDP = CSng(tmpVal * PARA_LO_INC)
                'IC5_FHP1 =0 Low  Range
                pIO.SetRegBits(43, 4, 0) 'IC5_FHP1 =0 Low  Range
            End If
            'IC5_FHDP_EN=1
            pIO.SetRegBits(30, 1, 1)
            pIO.SetRegBits(29, &HFF, tmpVal)
        End Set
    End Property
    Private mvarRFHDP As Single

    Public Property RFHDP() As Single
        Get
            RFHDP = mvarRFHDP
        End Get

        Set(ByVal value As Single)
            Dim tmpVal As Short
            Const PARA_MINSEG As Single = 0
            Const PARA_LO_INC = 0.8

            If value < Me.FHDPMin Then value = Me.FHDPMin
            If value > Me.FHDPMax Then value = Me.FHDPMax

            ' Same two-range split as WFHDP. Writing bit 2 of register 43 here also changes the
            ' range under any code WFHDP has already written.
            If value <= 102 Then
                tmpVal = CShort((value - Me.FHDPMin) / Me.FHDPInc)
                mvarRFHDP = tmpVal * Me.FHDPInc + Me.FHDPMin
                'IC5_FHP1 =1 High Range
                'IC5_FHP2 =0 Writer Bias
                pIO.SetRegBits(43, 4, 1)
            Else
                tmpVal = CShort((value - (PARA_MINSEG)) / PARA_LO_INC)
                mvarRFHDP = CSng(tmpVal * PARA_LO_INC)
                'IC5_FHP1 =0 Low Range
                pIO.SetRegBits(43, 4, 0)
            End If
            'IC5_FHDP_EN=1
            pIO.SetRegBits(30, 1, 1)
            pIO.SetRegBits(40, &HFF, tmpVal)
        End Set
    End Property

    'IC9_SENS_EN         &H22        'Sense Current Enable  (A3 reg IC9)
    Private mvarSensEN As Short

    Public Property SensEN() As Short

        Get
            SensEN = mvarSensEN
        End Get
        Set(ByVal value As Short)
            mvarSensEN = value
            ' Bit 7 of register 34, the same register that holds the sensor bias code and range
            ' bit.
            pIO.SetRegBits(34, &H80, value)
        End Set
    End Property

    'IC9_SENS
    Public ReadOnly Property SensBiasMin() As Single

        Get
            SensBiasMin = 40
        End Get

    End Property

    Public ReadOnly Property SensBiasMax() As Single

        Get
            SensBiasMax = 456.16
        End Get
    End Property
    Public ReadOnly Property SensBiasInc() As Single

        Get
            SensBiasInc = 4.1
        End Get
    End Property
    Private mvarSensBias As Single

    Public Property SensBias() As Single
        Get
            SensBias = mvarSensBias
        End Get

        Set(ByVal Value As Single)
            Dim tmpVal As Short
            Const PARA_R = 60.0!
            Const PARA_LO_INC = 6.19
            ' Out-of-range values are clamped, not zeroed. A stress value of 0, which
            ' ValidateStressParam accepts, is therefore written as 40.
            If Value < Me.SensBiasMin Then Value = Me.SensBiasMin
            If Value > Me.SensBiasMax Then Value = Me.SensBiasMax
            ' At or below 302.4 the code counts 4.1 steps from 40; above that it counts 6.19 steps
            ' from 60, and bit 6 of register 34 marks which. For example, 100 gives 14.6, code 15,
            ' stored 101.5; 400 gives 54.9, code 55, stored 400.45. The code stops at 63, the most
            ' six bits hold, so 302.4 stores 298.3 and SensBiasMax 456.16 stores 449.97.
            If Value <= 302.4 Then
                tmpVal = Math.Min(CShort((Value - Me.SensBiasMin) / Me.SensBiasInc), 63S)
                mvarSensBias = tmpVal * Me.SensBiasInc + Me.SensBiasMin

                pIO.SetRegBits(34, &H40, 0)
            Else
                tmpVal = Math.Min(CShort((Value - PARA_R) / PARA_LO_INC), 63S)
                mvarSensBias = CSng(tmpVal * PARA_LO_INC + PARA_R)

                pIO.SetRegBits(34, &H40, 1)
            End If
            pIO.SetRegBits(36, &H40, 0)
            ' The low six bits of register 34 hold the bias code; bit 6 was set just above to
            ' select the range.
            pIO.SetRegBits(34, &H3F, tmpVal)
        End Set
    End Property




    Private SavePreampGain As Double
    Public Overrides Sub PreampControlEventNET(ByVal EventName As String, ByRef RegValArr As System.Data.DataTable)
        MyBase.PreampControlEventNET(EventName, RegValArr)

        ' The base handler runs first. For this event, when FeatureVector bit 0 is clear, its
        ' first cell is then overwritten with 100.
        If EventName = "Default ABHV Offset" AndAlso ((Pr.FeatureVector) And 1) <> 1 Then

            RegValArr.Rows(0).Item(0) = 100
        End If

    End Sub

    Private Sub StartStopDeviceTerminateCleanup(ByRef state As Boolean)
        ' Setting both state and Start to False keeps a run from starting on a system whose card
        ' check failed.
        If state = True And daughterCardCheckFlag = False Then
            state = False
            qst.QuasiParameters.Start = False
        End If
    End Sub


#End Region ' Fault HDW"

End Class
