Option Strict On

Imports PreampBaseNET

Module Main


    Public qst As Object
    Public Hdw As Object 'MCC Digital I/O board object


    ''' <summary>
    ''' SetRegister reads Pr.daughterCardCheckFlag on every write, so Pr must be assigned before the
    ''' first write or a NullReferenceException is thrown.
    ''' </summary>
    Public Pr As Preamp


    Public V1Volt As Single
    Public V2Volt As Single
    Public V4Volt As Single
    Public Const RDFAULT As Int16 = 0
    Public Const WRFAULT As Int16 = 1
    ''' <summary>
    ''' PRWR and PRRD equal the R/W value clsPreampIO puts in frame bit 0: 0 for write, 1 for read.
    ''' </summary>
    Public Const PRWR As Int16 = 0 'Do not change its value
    Public Const PRRD As Int16 = 1 'Do not change its value
    ''' <summary>
    ''' PrON and PrOFF are a bit or line switched on (1) or off (0), such as FHDEN, SensEN and the fault line.
    ''' </summary>
    Public Const PrON As Int16 = 1
    Public Const PrOFF As Int16 = 0
    Public Const PREAMPCSLOW As Int16 = 0
    Public Const PREAMPCSHIGH As Int16 = 2

    'Hardware configuration constants
    Public Enum HardwareVersionEnum
        ''' <summary>
        ''' Plain ordinals 0-4, not bit flags.
        ''' </summary>
        HVer2001 = 0
        HVer2001Plus = 1
        HVer2002 = 2
        HVer2002USB = 3
        HVer2002USB2 = 4
    End Enum
    Public Const BHVEN As Int16 = 0
    Public Const FLTEN As Int16 = 1
    'Preamp features (for this part):
    Public Enum Features
        ''' <summary>
        ''' Powers of two, so features combine with Or into one value and are tested with And;
        ''' CRNTSNS Or HASBEPIN is 17.
        ''' </summary>
        CRNTSNS = 1
        ESDENAB = 2
        FLTSEPARATE = 4
        HASBEBIT = 8
        HASBEPIN = 16
        ACBIASCAP = 32
    End Enum

    Public Enum SoftBECtrl
        ''' <summary>
        ''' Ordinals 0-2 naming one state each; 1 Or 2 gives 3, which names no member.
        ''' </summary>
        off = 0 'BiasOff -> TriState
        BiasOff = 1  ' -> 0V
        biason = 2 'NormalMode e.g. -> 1.25V
    End Enum


    Public PRExt As New clsPrTemplate


    ''' <summary>
    ''' One shared instance; every frame built in clsPreampIO goes through it.
    ''' </summary>
    Public IntrfExt As New clsGenericIO


    Public gTimer As New clsStopWatch

    Public Sub ExceptionHandler(ByVal FuncName As String, ByVal ex As Exception, ByVal ErrSource As String)
        ' Blocks until OK is pressed; the caption is ex.Source and the body holds the function
        ' name in brackets, the message and the stack trace.
        MsgBox("[" & FuncName & "] " & ex.Message & vbCr & ex.StackTrace & vbCr, MsgBoxStyle.OkOnly, ex.Source)
    End Sub

    'Select your pin setting and Exceptions here:
    Public Sub InitPinArray(ByRef PinArray As List(Of PinArrayItem), ByRef PinExceptArray As List(Of PinArrayExceptItem))
        'Define All of V of pins for Test:
        '========================================================================
        PinArray.Clear()
        ' Both lists are cleared first, so calling this again rebuilds them instead of adding
        ' duplicates.
        PinExceptArray.Clear()
        ' Each entry is tester pin number, pin name and a value that is 5000 or 0 here; the names
        ' are what the exception list below refers to.
        PinArray.Add(New PinArrayItem(18, "RDN", 5000))
        PinArray.Add(New PinArrayItem(17, "RDP", 5000))
        PinArray.Add(New PinArrayItem(19, "VCC", 0))
        PinArray.Add(New PinArrayItem(23, "VEE", 0))
        PinArray.Add(New PinArrayItem(30, "FLT", 5000))
        PinArray.Add(New PinArrayItem(7, "SDAT", 0))
        PinArray.Add(New PinArrayItem(25, "SCLK", 5000))
        PinArray.Add(New PinArrayItem(26, "SENA", 5000))
        PinArray.Add(New PinArrayItem(28, "RNW", 5000))
        PinArray.Add(New PinArrayItem(2, "WDP", 5000))
        PinArray.Add(New PinArrayItem(1, "WDN", 5000))
        PinArray.Add(New PinArrayItem(27, "MODE", 5000))
        PinArray.Add(New PinArrayItem(13, "FTEMP", 0))
        PinArray.Add(New PinArrayItem(5, "BOUT", 0))  'Not Mandatory pin setting (If not exist)
        PinArray.Add(New PinArrayItem(4, "AOUT", 0))   'Not Mandatory pin setting (If not exist)
        PinArray.Add(New PinArrayItem(31, "DSA1-A", 5000)) 'Digital Station A - PIN 1
        PinArray.Add(New PinArrayItem(10, "DSA1-B", 5000)) 'Digital Station A - PIN 1

        '========================================================================
        'Define All of Pins Exceptions for test:
        '========================================================================
        PinExceptArray.Add(New PinArrayExceptItem("WDP", "WDN", 0)) 'If actual value = 0 then the exception had been occured
        ' Each exception names two pins from PinArray by their exact names; renaming a pin above
        ' needs the same change here.
        PinExceptArray.Add(New PinArrayExceptItem("BOUT", "AOUT", 0)) 'If actual value = 0 then the exception had been occured
        PinExceptArray.Add(New PinArrayExceptItem("RDN", "RDP", 0)) 'If actual value = 0 then the exception had been occured


    End Sub

#Region "Bit Definition"

#Region "Reg BitModes"
    ''' <summary>
    ''' Every RegN enum holds the register address as addr plus its field masks. N is a hex offset
    ''' from &amp;H10, so Reg1A has addr &amp;H2A and Reg3F has &amp;H4F. In every enum the masks do
    ''' not overlap and together cover all 8 bits.
    ''' </summary>
    Public Enum Reg0
        addr = &H10
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        CHIPID = &HFF 'R        FF      ro      The result of reading this field should always be 30h
    End Enum


    Public Enum Reg1
        addr = &H11
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        GAIN = &HE0         'EF      046     Sets gain of:
        'If SNS_MSB = 0      111 1.2V CS+ or CS0
        ' DF 110 2.5V                 000 0.549V
        ' DF 001 0.139                 Others ~0.732V
        ' Else
        ' FF                        If SNS_MSB = 1
        ' 101 114 mV                  see reg 12
        ' 011 86.8 mV
        ' 001 65.1
        ' Others ~51.4 mV 
        UNUSED = &H10        ' see reg 15
        ''' <summary>
        ''' HS is the low nibble; register &amp;H5A gives HS &amp;HA and GAIN 2.
        ''' </summary>
        HS = &HF        ' FF R/W2P      "Sets up FILT for head selection read Nwrite operations"
        ' These bits program the writer Head Select 
        ' bits that are fed back to the servo as s HS [4:1]
        ' Writing to these bits and/or control bit WRHS 
        ' Causes an array data request interrupt 
    End Enum

    Public Enum Reg10
        addr = &H20
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        UNUSED = &HE0
        RD_SBW = &H10        '1F     see ref 15
        SERVO_READ = &H8        '05 R/W     This bit is used to control the SBW1 pin. Possibly unused. See Reg1F, bit 1(HORC)
        ' 1: SBW1 not under servo control              0: SBW1 is under servo control
        DFH_SBW_EN = &H4        ' 1 R/W2P    Enables DFH and SBW0 during iref write. Must be set to 0 if DFHEN is set . See reg 7, bit 5
        SBW0 = &H2        '   R/W2P    "Internal pin BW0, when set to 1 selects low current. When set to 0
        ' selects high current."
        ' "Gain control is available only when SBW0 is set to low current("
        ' Set to 1 in deep standby
        FAB_ID = &H1        '   R     Provides fabrication id. 0 = International Rect, 1 = Hitachi. Depends on pads changed by mask change
    End Enum

    Public Enum Reg11
        addr = &H21
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        SWHD = &HFF        '00 R     SWHD8-1 status.  D7-D0 contain the values of SWHD7-SWHD0
    End Enum

    Public Enum Reg12
        ''' <summary>
        ''' SNSBIAS is the 6-bit field in bits 0-5 (0-63); SNSBIASRNG in bit 6 selects which range
        ''' from the table it applies to.
        ''' </summary>
        addr = &H22
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        SNS_EN = &H80        '80     Enables sense current normal operation
        SNSBIASRNG = &H40        '80 R/W2P Sets the sense bias ranges as listed below:BIASRNG       SNSBIAS      Range
        ' 0 00 to 1F 0 to 5mA
        ' 1 00 to 1F 0 to 40mA
        SNSBIAS = &H3F        '00 R/W2P Current bias the servo block is currently giving to SNS [5:0]
        ' "SBIASRNG = 1 1111 40mA
        ' 0 0 00mA"
    End Enum

    Public Enum Reg13
        addr = &H23
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        SNS_COUNT_CLR = &H80
        SND_COUNT_EN = &H40
        ''' <summary>
        ''' SNSHPF is bits 3-5; register &amp;H2C masks to &amp;H28, which is 5 after shifting right
        ''' by 3.
        ''' </summary>
        SNSHPF = &H38 'R/W Filters out DC or external low frequency currents
        '000 is no filter (less than 100 KHz) when SNSHPF
        '001 is the fastest(high cutoff frequency  1.2GHz
        ' 111 is the slowest (low cutoff frequency  0.140MHz).
        SNSLPF = &H7
    End Enum

    Public Enum Reg14
        addr = &H24
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING


        SNSFLT_EN = &H80        '80     Enables the SNS fault
        SNS_IBIAS = &H40
        SNSBIASON = &H20        ' R Shows the status of the SNSBIAS same as bits SNS5-0 in register D. See reg 18
        ''' <summary>
        ''' SNSTHD is bits 1-4, so the threshold spans 0-15 once shifted right by 1.
        ''' </summary>
        SNSTHD = &H1E        '05 R/W2P D5 (least significant) are sets up the
        '"Threshold level for fault detection. SDTHD [7:0] combined with the accumulator threshold level for fault detection"
        UNUSED = &H1
    End Enum

    Public Enum Reg15
        addr = &H25
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        SNSSBW_HS = &HF0
        SNS_SBW_EN = &H8
        SNSGAIN = &H7
    End Enum

    Public Enum Reg16
        addr = &H26

        SNSLIMD = &HFF
    End Enum

    Public Enum Reg17
        ''' <summary>
        ''' SNS_MAKS_TIME uses bits 6-7 and SNS_DCGN bits 0-2.
        ''' </summary>
        addr = &H27

        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING


        SNS_MAKS_TIME = &HC0
        SNSGAINRNG = &H20
        UNUSED = &H18
        SNS_DCGN = &H7
    End Enum

    Public Enum Reg18
        addr = &H28
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        RHT = &HFF 'Read Signal Heater Temp.
    End Enum

    Public Enum Reg19
        addr = &H29
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        ALT_RHT = &HFF 'Read Alternate Signal Heater Temp.
    End Enum



    Public Enum Reg1A
        addr = &H2A
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        UNUSED = &H80        ' 0      Not used
        SNS_TO_RDXY = &H40        ' 0      Differential Sense Current is summed to the RD+Y- line 0:off 1: on
        SNS_POL_NEG = &H20        ' 0      SNS is negative
        SNS_POL_POS = &H10        ' 1      SNS is positive
        UNUSED2 = &HF
    End Enum

    Public Enum Reg1B
        ''' <summary>
        ''' SIF_SET is bits 5-6, so the 01 setting named in its note is &amp;H20 within the mask.
        ''' </summary>
        addr = &H2B

        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING


        HTR_SLEW_EN = &H80        '00 R/W2P Enables the Heater (Write mode) slew rate circuit  When set to 1 at write mode enabled
        ' HT_SLEW_EN = DFHEN & WRTSR & WF LO & W2ON& HT_PON
        SIF_SET = &H60        '10 R/W2P Selects the PHASE I range for the heater current soft start.
        ' Setting these bits to 01 will increase charge speed of the external cap 
        UNUSED = &H10        ' 0 R Always read as 0
        SFH_OFF_HD_SW = &H8        ' 0 R/W2P Sets when Iw current is being supplied by the independent writer
        ' Flex cable and not by the SHF
        DFH_RNG = &H4        ' 0 R/W2P "Selects the range of current for the double flex."
        '0 = approximately equal to the I APPROX prior to the
        'write operation
        '1 = approximately double.
        DGOSOFF = &H2        ' 0 R/W2P Write Offset Disabled
        W2RHTDLY = &H1        ' 0 R/W2P Sets delay time for when he heater is switched from write current to read current in the TAR configuration.
        '0 = 5µs
        '1 = 10µs
    End Enum


    Public Enum Reg1C
        addr = &H2C

        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING


        UNUSED = &HF0
        WRTTF2 = &H8 'F0    44/X 0 = WRTTF default, WRTTF &lt; 1 = WRTTF set to 2µs Timing 44h WR_DATA = 08 as indicated in datasheet

        UNUSED2 = &H4

        EN_FLTLAT = &H2 ' 2:to disable the fault latchup
        SRST = &H1 'No matter to be disabled
    End Enum

    Public Enum Reg1D
        addr = &H2D

        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        SNS_DC_OFFSET = &HFF 'R/W2P
    End Enum

    Public Enum Reg1E
        ''' <summary>
        ''' SNSCM spans bits 0-4 (0-31).
        ''' </summary>
        addr = &H2E
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        SNSCM_POL = &H80        ' 1 R/W2P Sets Common  Mode100: negative -17.6mv -&gt;11:positive  +17.6mv -&gt;10:no cm  -&gt; 01 positive  +8.8 mv
        SNS_DC_DIS = &H40        ' 1 R/W2P SNS DC offset Enabled 1:disable
        SNS_CM_EN = &H20        ' 0 R/W2P Sense Common Mode Enable
        SNSCM = &H1F        ' 0A R/W2P Bits 7-0 are read back of sense Common Mode
    End Enum

    Public Enum Reg1F
        addr = &H2F
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        RSVD = &H80        ' 0 R/W2P Reserved for BIAS symmetry
        RSVD2 = &H40        ' 0 R/W2P Reserved for BIAS symmetry
        UNUSED = &H20        ' 0      Pin segmentation not used
        HTR_OVERCURR_EN = &H10
        UNUSED2 = &HF
    End Enum

#End Region 'Reg BitModes


    ''' <summary>
    ''' Reg2 to RegF (&amp;H12-&amp;H1F) are declared after Reg2F, so the enums are not in address
    ''' order; look them up by name, not position.
    ''' </summary>
    Public Enum Reg2
        ''' <summary>
        ''' WRTZO takes bits 6-7 and IW bits 0-5 (0-63); register &amp;H85 gives WRTZO 2 and IW 5.
        ''' </summary>
        addr = &H12
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        WRTZO = &HC0         '00    047     In source mode:
        ' 00 No Change To IW
        ' Others reduce IW by ~WZRTO during TDFH period
        ' During W2ON period or after WRTTF time has expired
        ' prior to Source Mode, the Write Current (IW) is 
        ' Reduced While IW During WZERO Is Being Reduced By 
        ' (WRTZO[1:0] × 1.4mA) After WRTTF Expires, IW During 
        ' WZERO Is Set To Normal Operation. 
        'But check Placing With Reg46
        '****The value should be 30h for read by adrs=2 
        IW = &H3F 'R/W2C'Bits D5 (lsb) to D0 (msb). Sets the current level of IW.
    End Enum


    Public Enum Reg20
        addr = &H30
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        WRTTOSDRNG = &HC0
        WRTOSARNG = &H20
        UNUSED = &H1F
    End Enum

    Public Enum Reg21
        addr = &H31
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        RSVD = &HC0 ' Reserved for 011 grading
        REGLP = &H20
        RSVD2 = &H1F ' Reserved for 011 grading

    End Enum

    Public Enum Reg22
        addr = &H32
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        RSVD = &HC0 ' Reserved for 011 grading '00       
        WRTREGHI = &H30
        WRTREGMID = &HC
        WRTREGLOW = &H3

    End Enum

    ''' <summary>
    ''' Reg23-Reg25, Reg27-Reg29 and Reg2F reserve the whole byte; Reg21, Reg22, Reg26 and Reg2E
    ''' reserve only part of it.
    ''' </summary>
    Public Enum Reg23
        addr = &H33
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        RSVD = &HFF ' Reserved for 011 grading


    End Enum

    Public Enum Reg24
        addr = &H34
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        RSVD = &HFF ' Reserved for 011 grading


    End Enum

    Public Enum Reg25
        addr = &H35
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        RSVD = &HFF ' Reserved for 011 grading

    End Enum

    Public Enum Reg26
        addr = &H36
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        RSVD = &HFC ' Reserved for 011 grading

        DGW2RDLY = &H3

    End Enum

    Public Enum Reg27
        addr = &H37
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        RSVD = &HFF ' Reserved for 011 grading


    End Enum

    Public Enum Reg28
        addr = &H38
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        RSVD = &HFF ' Reserved for 011 grading


    End Enum

    Public Enum Reg29
        addr = &H39
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        RSVD = &HFF ' Reserved for 011 grading

    End Enum

    Public Enum Reg2A
        addr = &H3A
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        UNUSED = &H80
        'No Change To IW
        ' Others reduce IW by  WZRTO during TDFH period
        ' During W2ON period or after WRTTF time has expired
        ' prior to Source Mode, the Write Current (IW) is 
        ' Reduced While IW During WZERO Is Being Reduced By 
        ' (WRTZO[1:0]   1.4mA) After WRTTF Expires, IW During 
        ' WZERO Is Set To Normal Operation. 
        '    IW = (0.4 × IW LSB (SNS MSB + 0.4 * SNSGAIN[2:0] + 0.4 * OSA + WRTZO[1:0] * (1.4mA *(SNSGAINRNG(1 of reg 20))) + 1.4 * WRTZO[1:0]) 
        GAIN_LSB = &H40
        OSD_LSB = &H20
        UNUSED2 = &H1C

        IW_LSB = &H2
        SNS_MSB = &H1

    End Enum

    Public Enum Reg2B
        ''' <summary>
        ''' Four 2-bit fields; register &amp;HE4 splits into WPREHTLSB 3, WHTLSB 2, RHTLSB 1 and
        ''' ALT_RHTLSB 0.
        ''' </summary>
        addr = &H3B
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        WPREHTLSB = &HC0  'Used for Write-Pre-Heat
        WHTLSB = &H30  'Used for Heat
        RHTLSB = &HC  'value = 3h read
        ALT_RHTLSB = &H3

    End Enum

    Public Enum Reg2C
        addr = &H3C
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        EN_WR_ONLVS = &H80
        EN_RD_ONLVS = &H40
        EN_SNS_ONLVS = &H20
        EN_HTR_ONLVS = &H10
        ''' <summary>
        ''' LOWVEETH is bits 2-3 and LOWVCCTH bits 0-1; register &amp;H09 gives 2 and 1.
        ''' </summary>
        LOWVEETH = &HC  ' MSB
        LOWVCCTH = &H3  ' LSB
    End Enum

    Public Enum Reg2D
        addr = &H3D
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        WN_WR_ONLF = &H80 ' 0-> 8~17 m Volt  1->6~12.7 m Volt
        UNUSED = &H60
        TEMPSET = &H1C
        ERHS = &H2
        RHS = &H1
    End Enum


    Public Enum Reg2E
        addr = &H3E
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        RSVD = &HF0 ' Reserved for 011 grading

        DIS_RST_SFH_ONLV = &H8
        RSVD2 = &H7
    End Enum

    Public Enum Reg2F
        addr = &H3F
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        RSVD = &HFF ' Reserved for 011 grading
    End Enum

    Public Enum Reg3
        addr = &H13

        OSD = &HF0   '     Sets up the overshoot done level 
        OSA = &HF 'Sets up the overshoot adjusted level
    End Enum


    ''' <summary>
    ''' Reg30 to Reg33 are four full-byte values at consecutive addresses &amp;H40-&amp;H43.
    ''' </summary>
    Public Enum Reg30
        addr = &H40
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        DFHO = &HFF
    End Enum

    Public Enum Reg31
        addr = &H41
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        DFH1 = &HFF
    End Enum

    Public Enum Reg32
        addr = &H42
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        DFH2 = &HFF
    End Enum

    Public Enum Reg33
        addr = &H43
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        DFH3 = &HFF
    End Enum

    ''' <summary>
    ''' Reg34-Reg37 and Reg3C-Reg3F are whole unused bytes; ReadRegImg still reads them, since it
    ''' covers &amp;H10-&amp;H5F.
    ''' </summary>
    Public Enum Reg34
        addr = &H44
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING


        UNUSED = &HFF
    End Enum


    Public Enum Reg35
        addr = &H45
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING


        UNUSED = &HFF
    End Enum

    Public Enum Reg36
        addr = &H46
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING


        UNUSED = &HFF
    End Enum

    Public Enum Reg37
        addr = &H47
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING


        UNUSED = &HFF
    End Enum

    ''' <summary>
    ''' Reg38 to Reg3B share one layout at &amp;H48-&amp;H4B: bit 7 unused, bit 6 the _LSB bit, bits
    ''' 0-5 a 6-bit value (0-63), so one set of masks serves all four.
    ''' </summary>
    Public Enum Reg38
        addr = &H48
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        UNUSED = &H80
        IWH0_LSB = &H40   'Used for Write-Pre-Heat
        IWH0 = &H3F 'Used for Heat  ---  SEM_LSB = &H40;  IW = (0.4 × IW LSB (SNS MSB + 0.4 * SNSGAIN[2:0] + 0.4 * OSA + W2HT0[1:0] * (1.4mA * SNSGAINRNG[1](in reg20)) + 1.4 * W2HT0[1:0]);
    End Enum

    Public Enum Reg39
        addr = &H49
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        UNUSED = &H80
        IWH1_LSB = &H40   'Used for Write-Pre-Heat
        IWH1 = &H3F 'Used for Heat

    End Enum
    Public Enum Reg3A
        addr = &H4A
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        UNUSED = &H80
        IWH2_LSB = &H40 'Used for Write-Pre-Heat
        IWH2 = &H3F 'Used for Heat IW = (0.4 × IW LSB (SNS MSB + 0.4 * SNSGAIN[2:0] + 0.4 * OSA + W2HT0[1:0] * (1.4mA * SNSGAINRNG[1](in reg20)) + 1.4 * W2HT0[1:0]);

    End Enum

    Public Enum Reg3B
        addr = &H4B
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        UNUSED = &H80
        IWH3_LSB = &H40 'Used for Write-Pre-Heat
        IWH3 = &H3F 'Used for Heat IW = (0.4 × IW LSB (SNS MSB + 0.4 * SNSGAIN[2:0] + 0.4 * OSA + W2HT0[1:0] * (1.4mA * SNSGAINRNG[1](in reg20)) + 1.4 * W2HT0[1:0]);
    End Enum


    Public Enum Reg3C
        addr = &H4C

        UNUSED = &HFF
    End Enum
    Public Enum Reg3D
        addr = &H4D

        UNUSED = &HFF
    End Enum
    Public Enum Reg3E
        addr = &H4E

        UNUSED = &HFF
    End Enum
    Public Enum Reg3F
        addr = &H4F

        UNUSED = &HFF
    End Enum
    '0011 ' IW = (0.4 × IW LSB (SNS MSB + 0.4 * SNSGAIN[2:0] + 0.4 * OSA + W2HT1[1:0] * 1.4mA * (SNSGAINRNG(0 of register 20)) +    1.4 * W2HT1[1:0])     SNS_LSB = &H40;  IW = (0.4 × IW LSB (SNS MSB + 0.4 * SNSGAIN[2:0] + 0.4 * OSA + W2HT2[1:0] * (1.4mA * SNSGAINRNG[1]) + 1.4 * W2HT2[1:0]);
    '1011 ' IW = (0.4 × IW LSB (SNS MSB + 0.4 * SNSGAIN[2:0] + 0.4 * OSA + W2HT2[1:0] * (1.4mA * SNSGAINRNG[1]) + 1.4 * W2HT2[1:0]);
    '1100 ' IW = (0.4 × IW LSB (SNS MSB + 0.4 * SNSGAIN[2:0] + 0.4 * OSA + W2HT3[1:0] * (1.4mA * SNSGAINRNG[1]) + 1.4 * W2HT3[1:0]);


    Public Enum Reg4
        ''' <summary>
        ''' BW_BST is bit 7, LFC bits 5-6, BW bits 3-4 and ZIN bits 0-1; register &amp;H55 gives 0,
        ''' 2, 2 and 1.
        ''' </summary>
        addr = &H14
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        BW_BST = &H80 '           054     When set to 0 enables BW boost. When set to 1
        '0 1 BW0 shorted to RD+Y-
        LFC = &H60 '80    FF     "Bandwidth:
        '00 1.5Mhz
        ' 01 9MHz
        ' 10 21MHz
        ' 11 23MHz"
        BW = &H18 '10    FF     "Symmetry:
        ' 01 S = 12
        ' 1 1  S = 26"
        UNUSED = &H4
        ZIN = &H3 '01    FF     "Input impedance bits: This changes the feed back for the pre-
        ' 11 12.5 –
        ' 10 15
        ' 01 17.5
        ' 0 0  22.5"
    End Enum

    Public Enum Reg5
        addr = &H15
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        BIAS = &HFF '95     FF      Sets up the current source:
    End Enum


    Public Enum Reg6
        ''' <summary>
        ''' DGT sits in bits 4-5 and DGF in bits 1-3; register &amp;H3B gives DGT 3, DGF 5 and DGEN
        ''' 1.
        ''' </summary>
        addr = &H16
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING

        DGT_RNG = &H80 '00  060     Sets:
        '0= 1.7V
        ' 1= 2.5V
        AC_ERASE = &H40
        DGT = &H30 '11     Sets:
        ' 00 6mA
        ' 01 8mA
        ' 10 10mA
        ' 11 12mA
        DGF = &HE '09     000 31A
        ' 001 40.4A
        ' 010 46.6A
        ' 011 62A
        ' Set to 100 in Deep Standby Mode
        DGEN = &H1 '08   R/W      1 = digital write mode.    0 = read or deep standby mode.    
    End Enum

    Public Enum Reg7
        addr = &H17
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        WR_DIS = &H80 '00     Disables writer
        '1=TriState W+-
        ' 0= normal operation
        RD_MODE = &H40 '46     Selects read mode
        '0BruxV2;1BiasBlock
        DFH_EN = &H20 ' 00     0= oesn't support double flex heater function.    1 = double flex heater function enabled. 
        ' Set to 1 in deep standby
        IBIAS = &H10 '10     Read Bias unless DFHEN = 1      00=50 01=1.5 10=2.5 11=3.5mA
        DIGON = &H8 '00     1 = to enable digital write circuit. Take 200µS  0 = read or deep standby mode. 
        UNUSED = &H6 '11
        SLPB = &H1 '01     1 = active mode.     0 = deep standby
    End Enum

    Public Enum Reg8
        addr = &H18
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        HITEMP = &H80 '00      When set to 1 enables high temp protection
        WR_F_LO = &H40 '00  048     0 = high frequency 1 = low frequency
        WR_OPSH = &H20 '00    0=normal operation
        '1= tristate
        SNS_OPSH = &H10 '10     0= normal operation
        '1=tristate in TBR mode.
        HTR_OPSH = &H8 '01     0= normal operation
        '1= tristate in TBR mode
        MR_OP = &H4 '00     0= normal operation
        '1= tristate in TBR mode
        LVS = &H2 '00     0=normal operation
        '1= low voltage shutdown (sets HTR, MR, and writer
        ' amplifiers to tri-state)
        DIGSEQ = &H1
    End Enum

    Public Enum Reg9
        addr = &H19
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING'A      049 SNS R/W2P    R     SNS_M[8:0]
        ' SNS[0:5] from bit 13
        ' SNS[6] from bit 17 
        SNS = &HFF '00        0 = quick singularity detection block disabled. 1 = detection block enabled. 
    End Enum


    Public Enum RegA
        ''' <summary>
        ''' RegA uses the same bit positions as Reg8, one bit per mask, so a Reg8 bit and the RegA
        ''' bit with the same value line up.
        ''' </summary>
        addr = &H1A
        'seg.bitname        'VAL    'DEFAULT CONTROL CODE MEANING
        M_HITEMP = &H80 '05     04A Mask bits. When set to 0 high temperature
        M_WR_F_LO = &H40
        M_MR_OPSH = &H20
        M_SNS_OPSH = &H10
        M_HTR_OPSH = &H8
        M_MR_OP = &H4 '05     When set to 0 fault from bit 2
        MLVS = &H2 '05     When set to 0 fault from bit 1
        MDIGSEQ = &H1 '05     When set to 0 fault from bit 0
    End Enum

    Public Enum RegB
        addr = &H1B 'sent from ASIC  -58

        ADC = &HFF
    End Enum

    Public Enum RegC
        addr = &H1C 'RW control code;  -58

        WPREHT = &HFF
    End Enum

    Public Enum RegD
        addr = &H1D 'RW  control code; -59

        WHT = &HFF 'RW2P
    End Enum

    Public Enum RegE
        ''' <summary>
        ''' WRTTF is bits 4-5 and WRTSR bits 1-3; register &amp;H3E gives WRTTF 3 and WRTSR 7.
        ''' </summary>
        addr = &H1E 'RW  control code  -5A

        SBW1 = &H80 'BW1(15)                                        40      1
        RVEEL = &H40 'LV Hysteresis threshold (41 to 240 mV)        20      0
        WRTTF = &H30 'HV FAULT TIME(20-120µs)                       10      0 
        WRTSR = &HE 'SPM HT Slew Rate                               07      0 
        HTR_PV = &H1 'Register Bit                                  01      0 
    End Enum

    Public Enum RegF
        ''' <summary>
        ''' FLT_AMUX is bit 6; AMUX is the 6-bit field in bits 0-5 (0-63).
        ''' </summary>
        addr = &H1F
        UNUSED = &H80
        FLT_AMUX = &H40 'Mississipi
        AMUX = &H3F
    End Enum

#End Region 'Bit Definition

End Module
