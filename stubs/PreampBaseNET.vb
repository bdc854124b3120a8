' STAND-IN for PreampBaseNET, the host's base library for preamp plug-ins, which cannot be had here.
' A small working replacement written from the plug-in's own calls: only the members it uses. It
' reaches the tester through the running stand-in host (Quasi97.Application.Running).
Namespace PreampBaseNET

    Public Interface iPreampTest
        ReadOnly Property ID() As String
        Sub Initialize(ByRef test As Object)
        Sub Execute(ByRef test As Object)
    End Interface

    Public Interface iPreampIO
        Sub ReadRegImg(ByRef RegImg As Object)
        Sub Setregbits(ByVal Addr As Short, ByVal mask As Short, ByVal value As Short)
        Sub SetRegister(ByVal addr As Short, ByVal Data As Short)
        Function GetRegBits(ByVal addr As Short, ByVal mask As Short) As Short
        Function GetRegister(ByVal Addr As Short) As Short
    End Interface

    ''' <summary>A tester pin: its number, its name and its value.</summary>
    Public Class PinArrayItem
        Public ReadOnly Pin As Short
        Public ReadOnly Name As String
        Public ReadOnly Value As Integer

        Public Sub New(ByVal pin As Short, ByVal name As String, ByVal value As Integer)
            Me.Pin = pin
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

    ''' <summary>An exception between two pins named in the pin list.</summary>
    Public Class PinArrayExceptItem
        Public ReadOnly Pin1 As String
        Public ReadOnly Pin2 As String
        Public ReadOnly Value As Integer

        Public Sub New(ByVal pin1 As String, ByVal pin2 As String, ByVal value As Integer)
            Me.Pin1 = pin1
            Me.Pin2 = pin2
            Me.Value = value
        End Sub
    End Class

    Public Class clsPrTemplate
        ''' <summary>Puts the test in the plug-in's list and before the host's static tests.</summary>
        Public Shared Sub AddTest(ByVal tests As List(Of iPreampTest), ByVal staticTests As Object, ByVal test As iPreampTest)
            tests.Add(test)
            staticTests.Tests.Add(test)
        End Sub

        ''' <summary>Hands the pins, the pin exceptions and both test lists to the host.</summary>
        Public Sub Initialize3(ByVal host As Object, ByVal pins As List(Of PinArrayItem), ByVal pinExceptions As List(Of PinArrayExceptItem),
                               ByVal systemTests As List(Of iPreampTest), ByVal headTests As List(Of iPreampTest))
            host.PinArray = pins
            host.PinExceptArray = pinExceptions
            host.SystemTests = systemTests
            host.HeadTests = headTests
        End Sub
    End Class

    ''' <summary>
    ''' Keeps an image of every register written through it, so that SetRegBits can change some bits
    ''' of a register and keep the rest, and passes the frames to and from the tester.
    ''' </summary>
    Public Class clsGenericIO
        Private ReadOnly Image(255) As Short

        ''' <summary>The register's present value with value shifted into the place of mask.</summary>
        Public Function SetRegBits(ByVal addr As Short, ByVal mask As Short, ByVal value As Short) As Short
            Return (Image(addr) And Not mask) Or ((value << Shift(mask)) And mask)
        End Function

        ''' <summary>The bits of value under mask, shifted down to bit 0.</summary>
        Public Function GetRegBits(ByVal mask As Short, ByVal value As Short) As Short
            Return (value And mask) >> Shift(mask)
        End Function

        Public Sub SetRegister(ByVal addr As Short, ByVal Data As Short, ByVal SendBits() As Short)
            Image(addr) = Data
            Quasi97.Application.Running.QSTHardware.PreampTransfer(SendBits, Nothing)
        End Sub

        Public Sub GetRegister(ByVal SendBits() As Short, ByVal ReceiveBits() As Short)
            Quasi97.Application.Running.QSTHardware.PreampTransfer(SendBits, ReceiveBits)
        End Sub

        Private Shared Function Shift(ByVal mask As Short) As Integer
            Dim n As Integer
            Do While n < 15 AndAlso (mask And (1 << n)) = 0
                n += 1
            Loop
            Return n
        End Function
    End Class

    Public Class clsStopWatch
        Public Sub Wait(ByVal seconds As Double)
            Threading.Thread.Sleep(TimeSpan.FromSeconds(seconds))
        End Sub
    End Class

    ''' <summary>The base class of a preamp: its state, and the members a preamp overrides.</summary>
    Public MustInherit Class clsPreampBase
        Public ID As String
        Public FeatureVector As Integer
        Public NumberOfHeads As Short
        Public WriteCurrentMax, WriteCurrentMin, WriteCurrentRes As Double
        Public ReadBiasMin, ReadBiasMax, ReadBiasRes As Double
        Public ReadOnly RDxRDyGainARR As New List(Of Single)
        Public ReadOnly ColSystemTestsNET As New List(Of iPreampTest)
        Public ReadOnly colHdTestsNET As New List(Of iPreampTest)

        Protected pIO As iPreampIO
        Protected mvarWriteCurrent As Double
        Protected mvarReadBias As Double
        Protected mvarHeadSelect As Short
        Protected mvarPreampRdxRdyGain As Single
        Protected mvarPreampABHV As Boolean

        Public ReadOnly Property InterfaceObj() As iPreampIO
            Get
                Return pIO
            End Get
        End Property

        Public ReadOnly Property PreampGain() As Single
            Get
                Return mvarPreampRdxRdyGain
            End Get
        End Property

        ''' <summary>Whether the tester's daughter card answers.</summary>
        Public Function PowerUpValidateDTCard() As Boolean
            Return Quasi97.Application.Running.QSTHardware.DaughterCardAnswers
        End Function

        Public MustOverride Sub Initialize2(ByRef qsPtr As Object)
        Public MustOverride Sub PowerUp()
        Public MustOverride Sub PowerDown()
        Public MustOverride Property HeadSelect() As Short
        Public MustOverride Property PreampRdxRdyGain() As Single
        Public MustOverride Property ReadBias() As Double
        Public MustOverride Property WriteCurrent() As Double
        Public MustOverride Sub PreampABHV(ByVal mode As Boolean)
        Public MustOverride Sub RunStress(ByVal mode As Short, ByVal EventID As Short, ByRef StressParam As String)
        Public MustOverride Sub SetSoftwareBECtrl(ByVal data As Short)
        Public MustOverride Sub ValidateStressParam(ByVal EventID As Short, ByRef StressParam As String, ByRef isValidParam As Boolean)

        ''' <summary>A control event from the host; the base has none of its own.</summary>
        Public Overridable Sub PreampControlEventNET(ByVal EventName As String, ByRef RegValArr As DataTable)
        End Sub
    End Class

End Namespace
