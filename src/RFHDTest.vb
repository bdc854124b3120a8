Public Class RFHDTest
    Implements PreampBaseNET.iPreampTest
    Private mvarID As String
    Public ReadOnly Property ID() As String Implements PreampBaseNET.iPreampTest.ID
        Get
            ID = mvarID
        End Get
    End Property

    Public Sub New()
        mvarID = "RFHD Test"
    End Sub

    ''' <summary>
    ''' Same sequence as the WFHD test but in read mode with channel &amp;H8. RFHDV and FHDEN are
    ''' restored in Finally, including after Exit Sub.
    ''' </summary>
    Public Sub Execute(ByRef [test] As Object) Implements PreampBaseNET.iPreampTest.Execute
        Dim R As Single           'resistance reading from test stand
        Dim Cycle As Short          'count of cycles performed

        Dim a, b As Single
        Dim RegIO As PreampBaseNET.iPreampIO = Pr.InterfaceObj
        Dim save_RFHDV As Single
        Dim save_FHDEN As Short

        Try
            'the sensor resistance reading formula is R(sens)=a+b*(register value)
            'where a=0, and b=0.8
            a = 0.0
            ' A register reading of 50 gives 0 + 0.8 * 50 = 40 ohms.
            b = 0.8

            save_RFHDV = Pr.RFHDV
            save_FHDEN = Pr.FHDEN

            For Cycle = 1 To [test].Cycles
                Call Pr.Fault_BHV_Mode(1)
                Hdw.PrWrRdMode = PRRD

                'select channel to read RFHD voltage
                Call RegIO.SetRegBits(31, &H3FS, &H8S)
                'wait 3 msec
                gTimer.Wait(0.003)
                'conversion start
                Call RegIO.SetRegBits(23, &H8S, &H1S)
                'wait 10 msec
                gTimer.Wait(0.010)
                'read back Voltage
                R = a + b * RegIO.GetRegBits(27, &HFFS)

                [test].colResults.Item(1).AddResult("RFHD Resistance (Ohm)", R, Cycle)
            Next
            Exit Sub

        Catch ex As Exception
            Call ExceptionHandler("Execute", ex, ID)
        Finally
            ' PowerUp runs before the restore so the saved RFHDV and FHDEN are applied last.
            Pr.PowerUp()
            Pr.RFHDV = save_RFHDV
            Pr.FHDEN = save_FHDEN
        End Try
    End Sub

    Public Sub Initialize(ByRef test As Object) Implements PreampBaseNET.iPreampTest.Initialize
        test.RegisterResult("RFHD Resistance (Ohm)")
    End Sub
End Class
