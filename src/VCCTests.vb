Public Class VCCTests : Implements PreampBaseNET.iPreampTest
    Private mvarID As String
    Private ResultArray(,) As String

    ''' <summary>
    ''' Fills row curidx with the four result names for one condition, so name "X" gives "Icc X
    ''' (mA)" through "Pee X (mW)". curidx must be a valid row, and the array needs at least four
    ''' columns.
    ''' </summary>
    Public Sub HelpInitialize(ByRef name As String, ByRef ArrayNx4(,) As String, ByRef curidx As Short)
        ArrayNx4(curidx, 0) = "Icc " & name & " (mA)"
        ArrayNx4(curidx, 1) = "Iee " & name & " (mA)"
        ArrayNx4(curidx, 2) = "Pcc " & name & " (mW)"
        ArrayNx4(curidx, 3) = "Pee " & name & " (mW)"
    End Sub

    ''' <summary>
    ''' Power is current times voltage on the same regulator channel: 50 mA at 5 V gives 250 mW. The
    ''' parameter ID hides the ID property inside this method.
    ''' </summary>
    Private Sub VCCVoltMeter(ByRef Hdw As Object, ByRef IC As Double, ByRef ID As Double, ByRef PC As Double, ByRef PD As Double)
        With Hdw
            IC = .HReadVoltRegCurrent(1, 10)
            ID = .HReadVoltRegCurrent(4, 10)
            PC = IC * .HReadVoltRegVoltage(1, 10)
            PD = ID * .HReadVoltRegVoltage(4, 10)
        End With
    End Sub

    ''' <summary>
    ''' Passes only if no fault shows with the oscillator switched on and a fault shows once it is
    ''' switched off. Either way it ends in read mode with the fault register cleared.
    ''' </summary>
    Public Function LowFrequencyPass() As String
        Dim Passed As Boolean                       'is the test result what its supposed to be
        With Hdw
            Passed = True
            Pr.ClearFaultRegister()
            ' The oscillator is switched in read mode, and the fault is read back in write mode.
            .PrWrRdMode = PRRD
            .OscSwitch = True
            .PrWrRdMode = PRWR
            If .PrFault = PrON Then
                Passed = False
            Else
                .OscSwitch = False
                If .PrFault <> PrON Then
                    Passed = False
                End If
            End If
            .PrWrRdMode = PRRD
        End With
        Pr.ClearFaultRegister()
        If Passed = True Then
            LowFrequencyPass = "OK"
        Else
            LowFrequencyPass = "Fail"
        End If
    End Function

    Public Sub Execute(ByRef [Test] As Object) Implements PreampBaseNET.iPreampTest.Execute
        'Define Required Variables and Objects.
        Dim ICX, IDX, PCX, PDX As Double            'VCC currents (measured directly)
        Dim ICY, IDY, PCY, PDY As Double            'VCC currents (measured via register)
        Dim i As Short

        ' The register-based values are zeroed at the start of every cycle before all eight
        ' results are recorded.
        For i = 1 To [test].Cycles

            IDY = 0
            ICY = 0
            PDY = 0
            PCY = 0
            VCCVoltMeter(Hdw, ICX, IDX, PCX, PDX)

            Call [test].colResults.Item(1).AddResult("Icc Total (mA)", ICX, i)
            Call [test].colResults.Item(1).AddResult("Iee Total (mA)", IDX, i)
            Call [test].colResults.Item(1).AddResult("Pcc Total (mW)", PCX, i)
            Call [test].colResults.Item(1).AddResult("Pee Total (mW)", PDX, i)

            Call [test].colResults.Item(1).AddResult("Vcc Meter (mA)", ICY, i)
            Call [test].colResults.Item(1).AddResult("Vee Meter (mA)", IDY, i)
            Call [test].colResults.Item(1).AddResult("Pvcc Meter (mW)", PCY, i)
            Call [test].colResults.Item(1).AddResult("Pvee Meter (mW)", PDY, i)

        Next
    End Sub

    Public Sub Initialize(ByRef [Test] As Object) Implements PreampBaseNET.iPreampTest.Initialize
        [Test].RegisterResult("Icc Total (mA)")
        [Test].RegisterResult("Iee Total (mA)")
        [Test].RegisterResult("Pcc Total (mW)")
        [Test].RegisterResult("Pee Total (mW)")
    End Sub

    Public ReadOnly Property ID() As String Implements PreampBaseNET.iPreampTest.ID
        Get
            ID = mvarID
        End Get
    End Property

    Public Sub New()
        mvarID = "VCC Tests"
        ' Six rows by four columns (0..5, 0..3), one column for each name HelpInitialize writes
        ' per row.
        ReDim ResultArray(5, 3)
    End Sub
End Class
