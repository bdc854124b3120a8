''' <summary>
''' Measures sensor bias through the preamp register interface on each test cycle, recording the
''' applied voltage, the measured current and a resistance derived from the two. Execute saves
''' SensBias and SensEN, then runs each cycle in read mode with fault behavior mode 1. Each cycle
''' disables the enable bit and clears the fault register before and after the measurement. Finally
''' powers up and restores the saved settings, even after an exception. Initialize registers the
''' three result names that Execute adds.
''' </summary>
Public Class SensorTests
    Implements PreampBaseNET.iPreampTest
    Private mvarID As String
    Public Sub Execute(ByRef test As Object) Implements PreampBaseNET.iPreampTest.Execute
        Dim sensor_itest As Single
        Dim cycle As Short
        Dim save_sens_bias As Single
        Dim save_sens_en As Short

        Dim RegIO As PreampBaseNET.iPreampIO = Pr.InterfaceObj
        Dim a, b As Single
        Try
            a = 0.000
            ' Current is a + b times the 8-bit register 27 reading; for example, a reading of 100
            ' gives 3.2.
            b = 0.032

            Hdw.PrWrRdMode = PRRD

            save_sens_bias = Pr.SensBias
            save_sens_en = Pr.SensEN

            For cycle = 1 To [test].Cycles
                Pr.Fault_BHV_Mode(1)
                'Disable SENS-EN
                RegIO.SetRegBits(26, &H10S, 0)
                Pr.ClearFaultRegister()

                'Verify correct initial conditions do not cause fault
                If save_sens_bias <= Pr.SensBiasMin Then
                    ' Bias at or below the minimum is raised to 100 on every cycle, because the
                    ' saved value is never changed, and Finally restores it.
                    Pr.SensBias = 100.0
                End If
                Pr.SensEN = PrON


                'force sens bias to min. current range
                Call RegIO.SetRegBits(31, &H3FS, &H6S)
                'wait 3 msec
                gTimer.Wait(0.003)
                'conversion start
                RegIO.SetRegBits(23, &H8S, &H1S)
                'wait 10 msec
                gTimer.Wait(0.010)

                'read back the test current
                sensor_itest = a + b * RegIO.GetRegBits(27S, &HFFS)

                [test].colResults.Item(1).AddResult("Sensor Voltage (mV)", Pr.SensBias, cycle)

                [test].colResults.Item(1).AddResult("Sensor Bias (mA)", sensor_itest, cycle)

                'calculate sens resistance
                If sensor_itest <> 0.0 Then
                    ' Resistance is bias divided by current; for example, 100 / 3.2 gives 31.25.
                    [test].colResults.Item(1).AddResult("Sensor Resistance", Pr.SensBias / sensor_itest, cycle)
                Else
                    ' A zero current records a fixed 1000000 in place of dividing by zero.
                    [test].colResults.Item(1).AddResult("Sensor Resistance", 1000000, cycle)
                End If


                Pr.SensEN = PrOFF
                'Disable SENS-EN
                RegIO.SetRegBits(26, &H10S, 0)
                Pr.ClearFaultRegister()
            Next
        Catch ex As Exception
            Call ExceptionHandler("Execute", ex, ID)
        Finally
            Pr.PowerUp()
            Pr.SensBias = save_sens_bias
            Pr.SensEN = save_sens_en
        End Try
    End Sub

    Public Sub Initialize(ByRef test As Object) Implements PreampBaseNET.iPreampTest.Initialize
        test.RegisterResult("Sensor Voltage (mV)")
        test.RegisterResult("Sensor Bias (mA)")
        test.RegisterResult("Sensor Resistance")
    End Sub

    Public ReadOnly Property ID() As String Implements PreampBaseNET.iPreampTest.ID
        Get
            ID = mvarID
        End Get
    End Property

    Sub New()
        mvarID = "Sensor Tests"
    End Sub
End Class
