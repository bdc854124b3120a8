Public Class WFHATest : Implements PreampBaseNET.iPreampTest
    Private mvarID As String
    Public ReadOnly Property ID() As String Implements PreampBaseNET.iPreampTest.ID
        Get
            ID = mvarID
        End Get
    End Property
    Public Sub New()
        mvarID = "WFHA Test"
    End Sub
    ''' <summary>
    ''' Each cycle reads the low-gain channel, applies the offset and gain correction, and records
    ''' the WFHA resistance and the fixed current-source value j.
    ''' </summary>
    Public Sub Execute(ByRef [test] As Object) Implements PreampBaseNET.iPreampTest.Execute
        Dim Cycle As Short
        Dim Channel As Short

        Dim a, b, c As Single
        Dim RegIO As PreampBaseNET.iPreampIO = Pr.InterfaceObj
        Dim ResistanceOffset As Single
        Dim Ro As Single
        Dim SaveWFHDV As Single
        Dim SaveFHDEN As Short
        Dim j As Short          'bit setup

        Try
            b = 0.506
            ' If (reading + offset) * Ro comes to 1.0, the result is 160 * (1.0 - 0.506) = 79.04
            ' ohms.
            c = 160.0

            SaveWFHDV = Pr.WFHDV
            SaveFHDEN = Pr.FHDEN

            For Cycle = 1 To [test].Cycles
                Pr.Fault_BHV_Mode(0)

                'write reg 31 to read Wfha+ & Wfha-
                Hdw.PrWrRdMode = PRWR

                ' j is only reported as the current source value and is not written to the chip
                ' here.
                j = 10
                RegIO.SetRegBits(31, &H3FS, 5)
                gTimer.Wait(0.003)

                Channel = Hdw.MRChannel

                'read resistance
                a = Hdw.HReadLoGain(Channel, 10)
                ' The offset is scaled by 1/1000 before it is added to the reading.
                ResistanceOffset = Hdw.GetLowGainOffs(Channel) / 1000

                'trim back out differential amp resistance (2*1K)
                Ro = 2 * Hdw.ResistanceGainNew(Channel)

                'these two lines got copied from the existing WFHD test program...seem to work
                'remember!!!!this is an A/D setup
                'only a friggen A/D!!
                a = (a + ResistanceOffset) * Ro

                'remove DUT's Vos (correct up to here)
                a = c * (a - b)
                [test].colResults.Item(1).AddResult("WFHA Resistance (Ohm)", a, Cycle)
                [test].colResults.Item(1).AddResult("WFHA Current Source (mA)", j, Cycle)
            Next
            Exit Sub


        Catch ex As Exception
            Call ExceptionHandler("Execute", ex, ID)
        Finally
            ' Runs after Exit Sub as well, so the saved WFHDV and FHDEN always end up restored.
            Pr.PowerUp()
            Pr.WFHDV = SaveWFHDV
            Pr.FHDEN = SaveFHDEN
        End Try
    End Sub

    Public Sub Initialize(ByRef [test] As Object) Implements PreampBaseNET.iPreampTest.Initialize
        test.RegisterResult("WFHA Resistance (Ohm)")
        test.RegisterResult("WFHA Current Source (mA)")
    End Sub
End Class
