<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual), System.Runtime.InteropServices.ComVisible(True)> _
Public Class WFHDTest
    Implements PreampBaseNET.iPreampTest

    Private mvarID As String

    ''' <summary>
    ''' Runs Cycles passes, each recording one WFHD resistance. The saved heater voltage and enable
    ''' are restored in Finally on both normal and failing exit.
    ''' </summary>
    Public Sub Execute(ByRef [test] As Object) Implements PreampBaseNET.iPreampTest.Execute
        Dim Res As Single           'resistance reading from test stand
        Dim Cycle As Short          'count of cycles performed

        Dim a, b As Single
        Dim RegIO As PreampBaseNET.iPreampIO = Pr.InterfaceObj
        Dim save_WFHDV As Single
        Dim save_FHDEN As Short

        Try
            'the sensor resistance reading formula is R(sens)=a+b*(register value)
            'where a=0, and b=0.8
            a = 0
            ' A register reading of 100 gives 0 + 0.8 * 100 = 80 ohms.
            b = 0.8

            ' Saved before the loop so Finally can put them back after the register writes below.
            save_WFHDV = Pr.WFHDV
            save_FHDEN = Pr.FHDEN

            For Cycle = 1 To [test].Cycles
                Pr.Fault_BHV_Mode(1)
                Hdw.PrWrRdMode = PRWR

                'select channel to read WFHD voltage, and enable FHD-EN by setting the mask 'WFHD WFHD-EN FHD-EN ==> 1 0 1'
                RegIO.SetRegBits(31, &H3FS, &H5S)
                'wait 3 msec
                gTimer.Wait(0.003)
                'conversion start
                RegIO.SetRegBits(23, &H8S, &H1S)
                'wait 10 msec
                gTimer.Wait(0.010)
                'read back Voltage
                Res = a + b * RegIO.GetRegBits(27, &HFFS)

                [test].colResults.Item(1).AddResult("WFHD Resistance (Ohm)", Res, Cycle)
            Next
            ' Exit Sub inside Try still runs Finally, so the settings are restored on success too.
            Exit Sub

        Catch ex As Exception
            Call ExceptionHandler("Execute", ex, ID)
        Finally
            ' PowerUp runs first so the saved values are applied last and are not overwritten by
            ' it.
            Pr.PowerUp()
            Pr.WFHDV = save_WFHDV
            Pr.FHDEN = save_FHDEN
        End Try
    End Sub

    Public Sub Initialize(ByRef test As Object) Implements PreampBaseNET.iPreampTest.Initialize
        test.RegisterResult("WFHD Resistance (Ohm)")
    End Sub

    Public ReadOnly Property ID() As String Implements PreampBaseNET.iPreampTest.ID
        Get
            ID = mvarID
        End Get
    End Property

    Public Sub New()
        mvarID = "WFHD Test"
    End Sub
End Class
