' Reads the chip identification register on each cycle and turns the value into a channel count.
' Execute records both the hex ID and the count. Initialize registers the two result names that
' Execute uses.
Imports Quasi97
Imports PreampBaseNET

Public Class IdentificationTests
    Implements iPreampTest

    Private mvarID As String = "Identification Tests"

#Region "iPreamp Implementations"
    Public ReadOnly Property ID() As String Implements PreampBaseNET.iPreampTest.ID
        Get
            Return mvarID
        End Get
    End Property

    Public Sub Execute(ByRef testobj As Object) Implements PreampBaseNET.iPreampTest.Execute

        Dim intLoopCnt As Short
        Dim ChipID As Short
        Dim intChanCnt As Integer
        Dim RegIO As iPreampIO
        RegIO = Pr.InterfaceObj
        ' -1 marks an unrecognised chip ID.
        intChanCnt = -1

        For intLoopCnt = 1 To testobj.Cycles
            'read chip id
            ChipID = RegIO.GetRegBits(16, 255)
            testobj.colResults(1).AddResult("Chip ID (Hex)", Hex(ChipID), intLoopCnt)

            ' Hex gives uppercase digits with no leading zeros, so a reading of 245 becomes "F5"
            ' and maps to 4 channels.
            Select Case Hex(ChipID)
                Case "F5"
                    intChanCnt = 4
                Case "F7"
                    intChanCnt = 2
                ' The count is reset every cycle, so an unknown ID never keeps the previous
                ' cycle's count.
                Case Else
                    intChanCnt = -1
            End Select
            testobj.colResults(1).AddResult("Channel Count", intChanCnt, intLoopCnt)
        Next intLoopCnt
    End Sub

    Public Sub Initialize(ByRef testObj As Object) Implements PreampBaseNET.iPreampTest.Initialize
        ' The RegisterResult sub adds a column heading to results form
        testObj.RegisterResult("Chip ID (Hex)")
        ' These names must match the AddResult names in Execute.
        testObj.RegisterResult("Channel Count")
    End Sub
#End Region

End Class
