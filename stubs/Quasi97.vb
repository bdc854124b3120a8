' STAND-IN for the host program Quasi97, its tester hardware and the preamp chip on it. It is not the
' host: it holds only what the plug-in calls, so that the plug-in's code can run. Every hardware
' reading answers what the caller put in Hardware.Readings, and one that is not there throws.
Namespace Quasi97

    Public Class Application
        ''' <summary>The host created last; the base library reaches the tester through it.</summary>
        Public Shared Running As Application

        Public AppVersion As String
        Public ReadOnly QSTHardware As New Hardware
        Public ReadOnly StaticTests As New TestList
        Public ReadOnly QuasiParameters As New Parameters
        Public ReadOnly CustomStressParameters As New StressParameters
        Public ReadOnly SynthBoardParameters As New SynthBoard
        ' Handed over by the plug-in's Initialize3.
        Public PinArray, PinExceptArray, SystemTests, HeadTests As Object

        Public Sub New()
            Running = Me
        End Sub
    End Class

    Public Class TestList
        Public colResultNames As Object
        Public ReadOnly Tests As New List(Of Object)
    End Class

    Public Class Parameters
        Public Start As Boolean
        Public Event StartStopDeviceTerminate(ByRef state As Boolean)

        ''' <summary>Starts a run, unless a handler of StartStopDeviceTerminate vetoes it.</summary>
        Public Function StartRun() As Boolean
            Dim state As Boolean = True
            Start = True
            RaiseEvent StartStopDeviceTerminate(state)
            Return state And Start
        End Function
    End Class

    Public Class SynthBoard
        Public WriteStopPolarity As Short
    End Class

    Public Class StressEvent
        Public ID As Short
        Public Name As String
        Public AvailList() As String
        Public RestrictedChoice As Boolean
        Public ModID As String
    End Class

    Public Class StressParameters
        Public ReadOnly Events As New List(Of StressEvent)
        Public ReadOnly CurrentParamLayer As New ParamLayer

        ''' <summary>Registers an event and hands back its ID, 1 for the first.</summary>
        Public Function AddEvent(ByVal name As String, ByVal availList() As String, ByVal restrictedChoice As Boolean, ByVal modID As String) As Short
            Events.Add(New StressEvent With {.ID = CShort(Events.Count + 1), .Name = name, .AvailList = availList,
                                             .RestrictedChoice = restrictedChoice, .ModID = modID})
            Return CShort(Events.Count)
        End Function

        Public Function FindEventID(ByVal name As String) As Short
            Return Events.Find(Function(e) e.Name = name).ID
        End Function
    End Class

    Public Class ParamLayer
        Public ReadOnly Params As New List(Of KeyValuePair(Of Short, Boolean))

        Public Sub AddParam(ByVal eventID As Short, ByVal selected As Boolean)
            Params.Add(New KeyValuePair(Of Short, Boolean)(eventID, selected))
        End Sub
    End Class

    ''' <summary>The host's test object: cycles to run, and the results recorded.</summary>
    Public Class Test
        Public Cycles As Short
        Public ReadOnly ResultNames As New List(Of String)
        Public ReadOnly colResults As New Collection

        Public Sub New(ByVal cycles As Short)
            Me.Cycles = cycles
            colResults.Add(New Results)
        End Sub

        Public Sub RegisterResult(ByVal name As String)
            ResultNames.Add(name)
        End Sub
    End Class

    Public Class Results
        Public ReadOnly Values As New List(Of Result)

        Public Sub AddResult(ByVal name As String, ByVal value As Object, ByVal cycle As Short)
            Values.Add(New Result With {.Name = name, .Value = value, .Cycle = cycle})
        End Sub
    End Class

    Public Class Result
        Public Name As String
        Public Value As Object
        Public Cycle As Short
    End Class

    ''' <summary>The host's grid that a register image is read into.</summary>
    Public Class Grid
        Private Cells(,) As Object

        Public Sub [ReDim](ByVal firstRow As Integer, ByVal lastRow As Integer, ByVal firstCol As Integer, ByVal lastCol As Integer)
            ReDim Cells(lastRow - firstRow, lastCol - firstCol)
        End Sub

        Public Property value(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                Return Cells(row, col)
            End Get
            Set(ByVal v As Object)
                Cells(row, col) = v
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Stands in for the operator at the tester: while an action runs, presses OK on each message
    ''' box shown on this thread, after writing its text out and keeping it. It knows a message box
    ''' by the text field of Mono's message box form, so it serves under Mono only.
    ''' </summary>
    Public Class MessageBoxOperator
        Public Shared Function Answer(ByVal action As Action) As List(Of String)
            Dim shown As New List(Of String)
            Dim clock As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler clock.Tick,
                Sub()
                    For Each box As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                        Dim text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        If text Is Nothing OrElse Not box.Visible Then Continue For
                        shown.Add(CStr(text.GetValue(box)))
                        Console.WriteLine("[message box] " & shown(shown.Count - 1))
                        box.DialogResult = Windows.Forms.DialogResult.OK
                        Exit For
                    Next
                End Sub
            clock.Start()
            Try
                action()
            Finally
                clock.Dispose()
            End Try
            Return shown
        End Function
    End Class

    Public Class Hardware
        ''' <summary>Every reading the tester gives, by name: "LowGain.2" is the low-gain reading of channel 2.</summary>
        Public ReadOnly Readings As New Dictionary(Of String, Double)
        ''' <summary>The preamp chip's registers, as its serial frames wrote them.</summary>
        Public ReadOnly Registers(127) As Short
        Public ReadOnly Supplies As New Dictionary(Of Short, Single)
        Public PrWrRdMode As Short
        Public BiasEnable As Short
        Public OscSwitch As Boolean
        Public PtPtMode As Boolean
        Public MiscIOValue As Short

        Private Function Reading(ByVal name As String) As Double
            If Not Readings.ContainsKey(name) Then Throw New InvalidOperationException("The tester has no reading for " & name & ".")
            Return Readings(name)
        End Function

        Public Function ValidateHardwareVersion(ByVal minimum As Integer) As Boolean
            Return Reading("HardwareVersion") >= minimum
        End Function

        Public ReadOnly Property DaughterCardAnswers() As Boolean
            Get
                Return Reading("DaughterCard") <> 0
            End Get
        End Property

        Public Sub SetVoltReg(ByVal supply As Short, ByVal volts As Single)
            Supplies(supply) = volts
        End Sub

        Public Function HReadVoltRegVoltage(ByVal supply As Short, ByVal samples As Short) As Double
            Return Supplies(supply)
        End Function

        Public Function HReadVoltRegCurrent(ByVal supply As Short, ByVal samples As Short) As Double
            Return Reading("Current." & supply)
        End Function

        Public Sub MiscIO(ByVal value As Short)
            MiscIOValue = value
        End Sub

        ''' <summary>The fault line in the present read/write mode and oscillator state.</summary>
        Public ReadOnly Property PrFault() As Short
            Get
                Return CShort(Reading("Fault.Mode" & PrWrRdMode & If(OscSwitch, ".OscOn", ".OscOff")))
            End Get
        End Property

        Public ReadOnly Property MRChannel() As Short
            Get
                Return CShort(Reading("MRChannel"))
            End Get
        End Property

        Public Function HReadLoGain(ByVal channel As Short, ByVal samples As Short) As Single
            Return CSng(Reading("LowGain." & channel))
        End Function

        Public Function GetLowGainOffs(ByVal channel As Short) As Single
            Return CSng(Reading("LowGainOffset." & channel))
        End Function

        Public Function ResistanceGainNew(ByVal channel As Short) As Single
            Return CSng(Reading("ResistanceGain." & channel))
        End Function

        Public Function HReadCapToGnd(ByVal channel As Short) As Single
            Return CSng(Reading("CapToGnd." & channel))
        End Function

        Public Sub HReadPinToGnd(ByVal pin As Short, ByVal mode As Short, ByRef value As Single)
            value = CSng(Reading("PinToGnd." & pin))
        End Sub

        ''' <summary>
        ''' One serial transfer to the preamp chip. Frame bit 0 is 1 to read, bits 1-3 are address
        ''' bits 4-6 and bits 4-7 address bits 0-3; a write carries the data in bits 8-15, least
        ''' significant first, and a read answers in ReceiveBits the same way. The chip ID (16) and
        ''' the ADC result (27) are readings.
        ''' </summary>
        Public Sub PreampTransfer(ByVal SendBits() As Short, ByVal ReceiveBits() As Short)
            Dim addr As Integer = SendBits(1) * &H10 + SendBits(2) * &H20 + SendBits(3) * &H40 +
                                  SendBits(4) + SendBits(5) * 2 + SendBits(6) * 4 + SendBits(7) * 8
            Dim i As Integer
            Dim data As Integer = 0
            If SendBits(0) = 0 Then
                For i = 0 To 7
                    data = data Or (SendBits(8 + i) << i)
                Next
                Registers(addr) = CShort(data)
                Return
            End If
            Select Case addr
                Case 16 : data = CInt(Reading("ChipID"))
                Case 27 : data = CInt(Reading("ADC"))
                Case Else : data = Registers(addr)
            End Select
            For i = 0 To 7
                ReceiveBits(i) = CShort((data >> i) And 1)
            Next
        End Sub
    End Class

End Namespace
