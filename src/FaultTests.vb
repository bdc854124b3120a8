' Checks that the preamp reports faults correctly, running a fixed sequence once per cycle.
' Execute first saves five preamp settings. In each cycle it switches to fault mode, clears the
' fault register and applies fixed voltage, bias and enable values. It then pulses write and read
' mode with the oscillator on, and reads the fault line and register 24 in read mode and again in
' write mode. Results go to colResults(1) under names that Initialize registers. The Finally block
' restores the hardware mode, powers up the preamp and writes back the saved settings.
Imports Quasi97
Imports PreampBaseNET

Public Class FaultTests
    Implements iPreampTest

    ''' <summary>
    ''' The ID property returns this value, and it is passed to ExceptionHandler to label errors
    ''' from this test.
    ''' </summary>
    Private mvarID As String = "Fault Tests"

#Region "iPreamp Implementations"
    ' Fault Tests
    Public ReadOnly Property ID() As String Implements PreampBaseNET.iPreampTest.ID
        Get
            Return mvarID
        End Get
    End Property

    Public Sub Execute(ByRef testobj As Object) Implements PreampBaseNET.iPreampTest.Execute
        Dim intLoopCnt As Short
        Dim RdReg As Short
        Dim FltReg As Short
        Dim outRegister As Short
        ' Save Preamp Values
        Dim tmpWFHDV As Single
        Dim tmpRFHDV As Single
        Dim tmpFHDEN As Short
        Dim tmpSensBias As Single
        Dim tmpSensEN As Short
        Dim RegIO As iPreampIO
        ' This is obtained outside the Try, so if it throws, the Finally restore does not run.
        RegIO = Pr.InterfaceObj

        Try
            ' Save values before starting test
            tmpWFHDV = Pr.WFHDV
            tmpFHDEN = Pr.FHDEN
            tmpRFHDV = Pr.RFHDV
            tmpSensBias = Pr.SensBias
            tmpSensEN = Pr.SensEN

            For intLoopCnt = 1 To testobj.Cycles
                ' Change To FLT Mode
                Pr.Fault_BHV_Mode(1)
                '________________________________________________________________________________ '
                ' !!!!! The value of this L005 128, 4 should be read During Power Up !!!!! '
                RegIO.SetRegBits(26, 255, 0)
                '________________________________________________________________________________ '
                ' Clear Fault Bit In Register
                Pr.ClearFaultRegister()
                ' Load All Faults And Enable Fault Bits
                Pr.WFHDV = 0.7
                Pr.RFHDV = 0.7
                Pr.SensBias = 80
                Pr.FHDEN = PrON
                Pr.SensEN = PrON
                Hdw.OscSwitch = True
                ' The write-then-read pulse happens with the oscillator on, so the read phase sees
                ' the loaded conditions.
                Hdw.PrWrRdMode = PrWR
                Hdw.PrWrRdMode = PrRD
                Hdw.OscSwitch = False
                ' Read Preamp Fault Bit (Should be Set To 1)
                RdReg = Hdw.PrFault
                ' Read L005H24 Fault Register
                FltReg = RegIO.GetRegister(24)
                Pr.ClearFaultRegister()
                outRegister = FltReg
                ' In read mode the fault line must be set, so PrOFF is recorded as FAIL.
                If RdReg = PrOFF Then
                    testobj.colResults(1).AddResult("Read Fault", "FAIL", intLoopCnt)
                Else
                    testobj.colResults(1).AddResult("Read Fault", "OK", intLoopCnt)
                End If
                testobj.colResults(1).AddResult("Read Fault Reg", outRegister, intLoopCnt)
                ' Clear Fault Bit in Register
                Pr.ClearFaultRegister()
                Hdw.OscSwitch = True
                Hdw.PrWrRdMode = PrWR
                ' Write To Fault Bit And Check Results
                RdReg = Hdw.PrFault
                FltReg = RegIO.GetRegister(24)  ' =00xx
                outRegister = outRegister Or FltReg
                ' This sample is taken while still in write mode, where the fault line must be
                ' clear, so PrON is a FAIL.
                If RdReg = PrON Then
                    testobj.colResults(1).AddResult("Write Fault", "FAIL", intLoopCnt)
                Else
                    testobj.colResults(1).AddResult("Write Fault", "OK", intLoopCnt)
                End If
                testobj.colResults(1).AddResult("Write Fault Reg", FltReg, intLoopCnt)
                testobj.colResults(1).AddResult("Fault Register", outRegister, intLoopCnt)
                ' Disable FHD Enable
                Pr.FHDEN = PrOFF
                ' Both enables are turned off and the mode is returned to read, so the next cycle
                ' starts from the same state.
                Pr.SensEN = PrOFF
                Hdw.OscSwitch = False
                Hdw.PrWrRdMode = PrRD
            Next intLoopCnt
            ' Unlock Device
            RegIO.SetRegBits(26, 255, 255)
            Exit Sub
        Catch ex As Exception
            ' Exit Sub still runs the Finally block, so the settings are restored after an error
            ' too.
            ExceptionHandler("Execute", ex, Me.ID)
            Exit Sub
        Finally
            With Hdw
                .OscSwitch = False
                .PrWrRdMode = PrRD
                Pr.ClearFaultRegister()
                ' The saved values are written after PowerUp, so they are the last settings
                ' applied.
                Pr.PowerUp()
                Pr.SensBias = tmpSensBias
                Pr.SensEN = tmpSensEN
                Pr.WFHDV = tmpWFHDV
                Pr.RFHDV = tmpRFHDV
                Pr.FHDEN = tmpFHDEN
            End With
        End Try
    End Sub

    ''' <summary>
    ''' These names must match the AddResult names in Execute exactly.
    ''' </summary>
    Public Sub Initialize(ByRef testObj As Object) Implements PreampBaseNET.iPreampTest.Initialize
        testObj.RegisterResult("Read Fault")
        testObj.RegisterResult("Read Fault Reg")
        testObj.RegisterResult("Write Fault")
        testObj.RegisterResult("Write Fault Reg")
        testObj.RegisterResult("Fault Register")
    End Sub
#End Region

End Class
