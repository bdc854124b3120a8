Imports Quasi97
Imports PreampBaseNET

''' <summary>
''' Each cycle measures read-head resistance through the low-gain path. RFHDV and FHDEN are restored
''' afterwards.
''' </summary>
Public Class RFHATest
    Implements iPreampTest
    Private mvarID As String = "RFHA Test"
#Region "iPreamp Implementations"
    Public ReadOnly Property ID() As String Implements PreampBaseNET.iPreampTest.ID
        Get
            Return mvarID
        End Get
    End Property

    Public Sub Execute(ByRef test As Object) Implements PreampBaseNET.iPreampTest.Execute
        Dim LINHipow As Single
        Dim NSCcvt As Single
        Dim RFHAval As Single
        Dim Ro As Single
        Dim ResistanceOffset As Single
        Dim Rdchan As Short
        Dim intLoopCnt As Short
        Dim save_RFHDV As Single
        Dim save_FHDEN As Short
        Dim RegIO As iPreampIO
        RegIO = Pr.InterfaceObj

        Try
            ' Default voltage ranges
            LINHipow = 0.506
            ' Multiplier to convert Ohms to uA
            NSCcvt = 160

            ' Setting flag value
            ' save_RFHDV stores the previous value of FHD
            ' save_FHDEN stores the Enable value
            save_RFHDV = Pr.RFHDV
            save_FHDEN = Pr.FHDEN

            For intLoopCnt = 1 To test.Cycles
                ' Select Read Paths Mode
                Pr.Fault_BHV_Mode(0)
                ' Setup path, Preamp IO is active
                Hdw.PrWrRdMode = PrRD
                ' Mask 63 covers the low six bits of register 31. Writing 8 turns on only bit 3 of
                ' those six.
                RegIO.SetRegBits(31, 63, 8)  '(6b'001000)
                ' Allow relays to settle
                Call gTimer.Wait(0.003)
                ' Set the MUX channel for measurement
                ' *lowG
                Rdchan = Hdw.MRChannel
                ' The 0.003 s wait above lets the relays settle before this reading.
                RFHAval = Hdw.HReadLoGain(Rdchan, 10)
                ' Correct for Source Offset Error
                ResistanceOffset = Hdw.GetLowGainOffs(Rdchan) / 1000
                Ro = (2 * Hdw.ResistanceGainNew(Rdchan))
                ' The resistance is 160 × ((reading + offset/1000) × 2 × gain − 0.506). For
                ' example, a reading of 0.1 with offset 0 and gain 3 gives 0.6. Then 0.6 − 0.506 =
                ' 0.094, and 0.094 × 160 = 15.04 Ohm.
                RFHAval = (RFHAval + ResistanceOffset) * Ro
                RFHAval = NSCcvt * (RFHAval - LINHipow)
                ' Add Results
                test.colResults(1).AddResult("RFHA Resistance (Ohm)", RFHAval, intLoopCnt)
                ' Set next loop
            Next intLoopCnt
            Exit Sub
        Catch ex As Exception
            ExceptionHandler("Execute", ex, Me.ID)
            Exit Sub
        Finally
            ' This runs after success and after an exception. The saved values are written after
            ' PowerUp, so they are the final settings.
            Pr.PowerUp()

            ' Return to orginal values
            Pr.RFHDV = save_RFHDV
            Pr.FHDEN = save_FHDEN
        End Try
    End Sub

    Public Sub Initialize(ByRef test As Object) Implements PreampBaseNET.iPreampTest.Initialize
        'register the return values
        test.RegisterResult("RFHA Resistance (Ohm)")
    End Sub

#End Region


End Class
