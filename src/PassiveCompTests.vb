Imports Quasi97
Imports PreampBaseNET

''' <summary>
''' Each cycle measures the capacitance to ground on channel 19 (VCC) and channel 23 (VEE), with the
''' PTPT path selected.
''' </summary>
Public Class PassiveCompTests
    Implements iPreampTest

    Private mvarID As String = "Passive Component Tests"

#Region "iPreamp Implementations"
    Public ReadOnly Property ID() As String Implements PreampBaseNET.iPreampTest.ID
        Get
            Return mvarID
        End Get
    End Property

    Public Sub Execute(ByRef test As Object) Implements PreampBaseNET.iPreampTest.Execute
        'Need to select the paths the tester will use
        Dim VCCCap As Single
        Dim VEECap As Single
        Dim intLoopCnt, wc_chan As Short

        ' Set path to PTPT (handles pin discharge and shorts testing)
        Hdw.PtPtMode = True

        For intLoopCnt = 1 To test.Cycles
            ' The channel numbers are set again on every cycle, so each reading always uses the
            ' same pin.
            wc_chan = 19
            VCCCap = Hdw.HReadCapToGnd(wc_chan)

            wc_chan = 23
            VEECap = Hdw.HReadCapToGnd(wc_chan)

            ' Expected: 8.3nF +20% - 0.1nF
            ' The above value is for the value sent in the form of S005F18,745,
            ' i.e. write 745 into register F18 with the subregister address
            ' set to 5 in the upper byte of the register
            test.colResults(1).AddResult("VCC Cap (uF)", VCCCap, intLoopCnt)
            test.colResults(1).AddResult("VEE Cap (uF)", VEECap, intLoopCnt)
        Next intLoopCnt
        Hdw.PtPtMode = False
    End Sub

    Public Sub Initialize(ByRef test As Object) Implements PreampBaseNET.iPreampTest.Initialize
        test.RegisterResult("VCC Cap (uF)")
        test.RegisterResult("VEE Cap (uF)")
    End Sub
#End Region

End Class
