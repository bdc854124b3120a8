' The plug-in keeps its preamp, host and register image in module-level state, so tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A stand-in host that has loaded the plug-in as the host does: New Preamp, Initialize2, PowerUp.
''' </summary>
Public MustInherit Class LoadedPreamp
    Protected ReadOnly Host As New Quasi97.Application
    Protected ReadOnly Hdw As Quasi97.Hardware = Host.QSTHardware
    Protected ReadOnly Plugin As PRMV81G2264.Preamp

    Protected Sub New()
        Host.AppVersion = "7.21.0"
        Hdw.Readings("HardwareVersion") = 3
        Hdw.Readings("DaughterCard") = 1
        Plugin = New PRMV81G2264.Preamp
        Plugin.Initialize2(Host)
        Plugin.PowerUp()
    End Sub

    Protected Function Reg(ByVal addr As Integer) As Integer
        Return Hdw.Registers(addr)
    End Function

    ''' <summary>Runs the registered test with this ID through Initialize and Execute, as the host does.</summary>
    Protected Function RunTest(ByVal id As String, Optional ByVal cycles As Short = 1) As Quasi97.Test
        Dim test As New Quasi97.Test(cycles)
        Dim t = Host.StaticTests.Tests.Cast(Of PreampBaseNET.iPreampTest).Single(Function(x) x.ID = id)
        t.Initialize(test)
        t.Execute(test)
        Return test
    End Function

    Protected Shared Function Result(ByVal test As Quasi97.Test, ByVal name As String, Optional ByVal cycle As Short = 1) As Object
        Return CType(test.colResults(1), Quasi97.Results).Values.Single(Function(r) r.Name = name AndAlso r.Cycle = cycle).Value
    End Function
End Class
