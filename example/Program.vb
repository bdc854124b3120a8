' Example host: loads the plug-in into the stand-in host from stubs/ and runs each of its jobs from
' there, doing the host's part and no more. Its one argument is a settings file of name = value lines.
Imports System.Globalization
Imports PreampBaseNET
Imports PRMV81G2264

Module Program
    Function Main(ByVal args() As String) As Integer
        ' Run goes inside Answer so that every message box the plug-in shows while it runs is
        ' pressed OK and printed, instead of waiting for a person. args(0) must be the settings
        ' file path, because nothing checks for a missing argument.
        Quasi97.MessageBoxOperator.Answer(Sub() Run(args(0)))
        Return 0
    End Function

    Private Sub Run(ByVal settingsFile As String)
        ' Creating the host sets Application.Running, which the base library uses to reach the
        ' tester, so the host must exist before any plug-in call.
        Dim host As New Quasi97.Application
        Dim cycles As Short = 1
        ' Lines that start with # or lack exactly one = are skipped. AppVersion and Cycles are
        ' settings, and any other name becomes a tester reading: "LowGain.2 = 0.8" sets
        ' Readings("LowGain.2") to 0.8, parsed with the invariant culture.
        For Each line In IO.File.ReadAllLines(settingsFile)
            Dim pair = line.Split("="c)
            If line.StartsWith("#") OrElse pair.Length <> 2 Then Continue For
            Select Case pair(0).Trim()
                Case "AppVersion" : host.AppVersion = pair(1).Trim()
                Case "Cycles" : cycles = Short.Parse(pair(1))
                Case Else : host.QSTHardware.Readings(pair(0).Trim()) = Double.Parse(pair(1), CultureInfo.InvariantCulture)
            End Select
        Next

        Dim plugin As New Preamp
        ' Initialize2 fills host.StaticTests, which the following lines list and run, so it
        ' precedes PowerUp and everything below.
        plugin.Initialize2(host)
        plugin.PowerUp()
        Console.WriteLine("Tests: " & String.Join(", ", host.StaticTests.Tests.Select(Function(t) CType(t, iPreampTest).ID)))

        plugin.HeadSelect = 2
        plugin.PreampRdxRdyGain = 10
        plugin.ReadBias = 0.5
        plugin.WriteCurrent = 30
        plugin.FHDEN = 1
        plugin.WFHDV = 1
        plugin.RFHDV = 1.5
        plugin.SensEN = 1
        plugin.SensBias = 100
        Console.WriteLine("Head {0}, gain {1}, read bias {2}, write current {3}", plugin.HeadSelect, plugin.PreampRdxRdyGain, plugin.ReadBias, plugin.WriteCurrent)
        Console.WriteLine(Heater(plugin))
        Dim image As New DataTable
        image.Columns.Add("Address")
        image.Columns.Add("Data")
        CType(plugin.InterfaceObj, clsPreampIO).ReadRegImgNET(image)
        Console.WriteLine("Register image: " & String.Join(" ", image.Rows.Cast(Of DataRow).Select(Function(r) r(0) & "=" & r(1))))

        ' Each test gets a fresh Test with the configured cycle count. An exception is printed,
        ' and any results recorded before it are still listed from colResults(1), the Results the
        ' Test constructor adds to the 1-based Collection.
        For Each t As iPreampTest In host.StaticTests.Tests
            Dim test As New Quasi97.Test(cycles)
            Try
                t.Initialize(test)
                t.Execute(test)
            Catch ex As Exception
                Console.WriteLine("{0} stopped: {1}", t.ID, ex.Message)
            End Try
            For Each r In CType(test.colResults(1), Quasi97.Results).Values
                Console.WriteLine("{0}: {1} [cycle {2}] = {3}", t.ID, r.Name, r.Cycle, r.Value)
            Next
        Next
        For Each vcc In host.StaticTests.Tests.OfType(Of VCCTests)()
            Dim names(0, 3) As String
            vcc.HelpInitialize("Total", names, 0)
            Console.WriteLine("VCC result names: " & String.Join(", ", names.Cast(Of String)))
            Console.WriteLine("VCC low-frequency pass: " & vcc.LowFrequencyPass())
        Next

        plugin.RunStress(Preamp.StressMode.strStoreParams, 0, "")
        Console.WriteLine("Stress params stored: " & String.Join(", ", host.CustomStressParameters.CurrentParamLayer.Params.Select(Function(p) p.Key)))
        For Each e In host.CustomStressParameters.Events
            ' A restricted event uses its first choice and any other the midpoint of AvailList(0)
            ' and AvailList(1). For example, "0" and "450" give "225", and top + 1, here 451, is
            ' also checked.
            Dim top As Double = Val(e.AvailList(1))
            Dim value As String = If(e.RestrictedChoice, e.AvailList(0), CStr((Val(e.AvailList(0)) + top) / 2))
            Dim good As Boolean = False, bad As Boolean = False
            plugin.ValidateStressParam(e.ID, value, good)
            plugin.ValidateStressParam(e.ID, CStr(top + 1), bad)
            Console.Write("Stress {0} (ID {1}): {2} valid {3}, {4} valid {5}; run with {2}", e.Name, e.ID, value, good, top + 1, bad)
            ' value is ByRef, so after the run it holds what RunStress handed back, which the next
            ' line prints.
            plugin.RunStress(Preamp.StressMode.strRunStress, e.ID, value)
            Console.WriteLine(" handed back {0}; {1}", value, Heater(plugin))
        Next

        Dim offset As New DataTable
        offset.Columns.Add("Value")
        ' A column added without a type holds strings, and the event may overwrite the 0 seeded
        ' here.
        offset.Rows.Add(0)
        plugin.PreampControlEventNET("Default ABHV Offset", offset)
        Console.WriteLine("Default ABHV Offset: " & offset.Rows(0)(0))
        plugin.SetSoftwareBECtrl(1)

        ' StartRun is tried before and after PowerDown to show whether the plug-in vetoes run
        ' starts while powered.
        Console.WriteLine("Start a run: " & If(host.QuasiParameters.StartRun(), "started", "vetoed"))
        plugin.PowerDown()
        Console.WriteLine("Powered down; start a run: " & If(host.QuasiParameters.StartRun(), "started", "vetoed"))
    End Sub

    Private Function Heater(ByVal plugin As Preamp) As String
        Return String.Format("WFHDV {0}, RFHDV {1}, FHDEN {2}, SensEN {3}, SensBias {4}, RFHDP {5}, WFHDP {6}",
                             plugin.WFHDV, plugin.RFHDV, plugin.FHDEN, plugin.SensEN, plugin.SensBias, plugin.RFHDP, plugin.WFHDP)
    End Function
End Module
