''' <summary>
''' Measures resistance from pin 13 to ground once per cycle in point-to-point mode, recording each
''' reading under the one result name that Initialize registers.
''' </summary>
Public Class TempTest : Implements PreampBaseNET.iPreampTest
    Private mvarID As String

    Public Sub Initialize(ByRef test As Object) Implements PreampBaseNET.iPreampTest.Initialize
        test.RegisterResult("Temp Resistance (Ohm)")
    End Sub

    Public Sub Execute(ByRef test As Object) Implements PreampBaseNET.iPreampTest.Execute
        Dim resistance As Single
        Dim Chan, Cyc As Short              'chan = pin channel, cyc = cycle counter
        ' Point-to-point mode is on only while the loop runs.
        Hdw.PtPtMode = True

        For Cyc = 1 To test.Cycles
            Chan = 13
            Call Hdw.HReadPinToGnd(Chan, 0, resistance)

            test.colResults.Item(1).AddResult("Temp Resistance (Ohm)", resistance, Cyc)
        Next
        Hdw.PtPtMode = False
    End Sub

    Public ReadOnly Property ID() As String Implements PreampBaseNET.iPreampTest.ID
        Get
            ID = mvarID
        End Get
    End Property

    Public Sub New()
        mvarID = "Temp Resistance"
    End Sub
End Class
