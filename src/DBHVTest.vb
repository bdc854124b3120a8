Public Class DBHVTest
    Implements PreampBaseNET.iPreampTest
    Private mvarID As String
    Public ReadOnly Property ID() As String Implements PreampBaseNET.iPreampTest.ID
        Get
            ID = mvarID
        End Get
    End Property

    Public Sub New()
        mvarID = "DBHV Test"
    End Sub

    ''' <summary>
    ''' Each cycle puts the preamp in BHV mode, where PreampABHV(True) routes the BHV level to the
    ''' analogue mux (register 31), and records the ADC code of register 27 as read. PowerUp in
    ''' Finally restores the preamp.
    ''' </summary>
    Public Sub Execute(ByRef [test] As Object) Implements PreampBaseNET.iPreampTest.Execute
        Dim Cycle As Short          'count of cycles performed
        Dim RegIO As PreampBaseNET.iPreampIO = Pr.InterfaceObj

        Try
            For Cycle = 1 To [test].Cycles
                Call Pr.Fault_BHV_Mode(0)
                'wait 3 msec
                gTimer.Wait(0.003)
                'conversion start
                Call RegIO.SetRegBits(23, &H8S, &H1S)
                'wait 10 msec
                gTimer.Wait(0.010)
                'read back the BHV level
                [test].colResults.Item(1).AddResult("DBHV ADC Code", RegIO.GetRegBits(27, &HFFS), Cycle)
            Next
            Exit Sub

        Catch ex As Exception
            Call ExceptionHandler("Execute", ex, ID)
        Finally
            Pr.PowerUp()
        End Try
    End Sub

    Public Sub Initialize(ByRef test As Object) Implements PreampBaseNET.iPreampTest.Initialize
        test.RegisterResult("DBHV ADC Code")
    End Sub
End Class
