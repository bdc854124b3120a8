Imports PreampBaseNET
Imports Microsoft.VisualBasic.ControlChars

''' <summary>
'''   Implements "Test 1" for PRMV81G22
''' </summary>
''' <remarks>
''' </remarks>
Public Class WriterResistance
  Implements PreampBaseNET.iPreampTest

  Private mvarID As String = "Write Resistance Test"  'DO NOT LOCALIZE

#Region " INTERFACE ENTRY POINTS "    'DO NOT MODIFY THIS REGION OF CODE
  '''---------------------------------------------------------------
  ''' <summary>
  '''   A read-only string identifying this test.
  ''' </summary>
  '''---------------------------------------------------------------
  Public ReadOnly Property ID() As String Implements iPreampTest.ID
    Get
      Return mvarID
    End Get
  End Property

  '''---------------------------------------------------------------
  ''' <summary>
  '''   This method executes the PRMV81G22 test routine.
  ''' </summary>
  ''' <param name="test">The <see cref="Tests.Test"> test </see> object being executed.</param>
  '''---------------------------------------------------------------
  Public Sub Execute(ByRef test As Object) Implements iPreampTest.Execute
    Dim lngResistance As Single
    Dim indx As Short
    Dim lngVcc As Object
    Dim sngSteps As Single
    Dim intStopPolarity As Short
    Dim RegIO As PreampBaseNET.iPreampIO = Pr.InterfaceObj
    Try
      sngSteps = 1
      lngVcc = 0
      ' Saved here because every cycle overwrites WriteStopPolarity.
      intStopPolarity = qst.SynthBoardParameters.WriteStopPolarity
      Hdw.PrWrRdMode = PRRD
      Pr.PreampABHV(False)
      ' If Cycles is below 1, no results are recorded.
      For indx = 1 To test.Cycles
        ' Write out '0'
        qst.SynthBoardParameters.WriteStopPolarity = 0
        Hdw.PrWrRdMode = PRWR
        RegIO.SetRegBits(31, 63, 3I)
        gTimer.Wait(0.003!)
        RegIO.SetRegBits(23, 8, 1I)
        gTimer.Wait(1.0#)
        ' sngSteps is 1 and lngVcc is 0, so this is the raw 8-bit register value, from 0 to 255.
        lngResistance = (sngSteps * RegIO.GetRegBits(27, 255)) - lngVcc
        ' A reading under 10 is retried with polarity 1, which is read from register 43 instead of
        ' 27.
        If lngResistance < 10 Then
          qst.SynthBoardParameters.WriteStopPolarity = 1
          RegIO.SetRegBits(31, 63, 3I)
          gTimer.Wait(0.003!)
          RegIO.SetRegBits(23, 8, 1I)
          gTimer.Wait(1.0#)
          lngResistance = (sngSteps * RegIO.GetRegBits(43, 255)) - lngVcc
        End If

        ' Example: a raw reading of 120 with a WriteCurrent of 40 records 3 ohms.
        test.colResults(1).AddResult("Write Resistance (Ohm)", _
                                   lngResistance / Pr.WriteCurrent, _
                                   indx)
      Next

      Hdw.PrWrRdMode = PRRD
      RegIO.SetRegBits(23, 8, 0I)
    Catch ex As Exception
      ExceptionHandler("Execute", ex, Me.ID)
    Finally
      ' Runs on success and on failure.
      Pr.PreampABHV(True)
      ' Puts back the polarity saved before the loop. Being in Finally, it also runs when a cycle
      ' throws.
      qst.SynthBoardParameters.WriteStopPolarity = intStopPolarity
      Pr.PowerUp()
    End Try
  End Sub

  '''---------------------------------------------------------------
  ''' <summary>
  '''   This method initializes the PRMV81G22 test.
  ''' </summary>
  ''' <param name="test">The <see cref="Tests.Test"> test </see> object being initialized.</param>
  '''---------------------------------------------------------------
  Public Sub Initialize(ByRef test As Object) Implements iPreampTest.Initialize
    test.RegisterResult("Write Resistance (Ohm)") '"Write Resistance (Ohm)" LOCALIZE
  End Sub
#End Region

End Class
