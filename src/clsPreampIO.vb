Imports PreampBaseNET


Public Class clsPreampIO
    Implements iPreampIO

    ''' <summary>
    ''' Sizes the late-bound table to 80 rows by 2 columns for registers &amp;H10-&amp;H5F; address
    ''' and data go in as hex text without leading zeros.
    ''' </summary>
    Public Sub ReadRegImg(ByRef RegImg As Object) Implements iPreampIO.ReadRegImg
        'RegImg YOU DO redim????
        RegImg.ReDim(0, 79, 0, 1)
        For i As Int16 = 0 To 79
            RegImg.value(i, 0) = Hex(i + 16)
            RegImg.value(i, 1) = Hex(GetRegister(CShort(i + 16)))
        Next            'Address=    FF      -    Data     F
    End Sub

    ''' <summary>
    ''' The table needs at least two columns; its old rows are cleared first.
    ''' </summary>
    Public Sub ReadRegImgNET(ByRef RegImg As DataTable)
        'RegImg YOU DO redim????
        RegImg.Rows.Clear()
        For i As Int16 = 16 To 95
            RegImg.Rows.Add({i.ToString("X"), GetRegister(i).ToString("X")})
        Next            'Address=    FF      -    Data     F
    End Sub


    Public Sub SetRegBits(ByVal Addr As Short, ByVal mask As Short, ByVal value As Short) Implements iPreampIO.Setregbits
        SetRegister(Addr, IntrfExt.SetRegBits(Addr, mask, value))
    End Sub


    ''' <summary>
    ''' Writes happen only while Pr.daughterCardCheckFlag is True; otherwise the call returns
    ''' silently with nothing sent.
    ''' </summary>
    Public Sub SetRegister(ByVal addr As Short, ByVal Data As Short) Implements iPreampIO.SetRegister
        Dim SendBits(15) As Short 'SendBits(15) enough for 16 bit transfer
        Dim i As Integer ' Register bite index
        Dim ws As Short 'working space


        If Pr.daughterCardCheckFlag Then
            'This command should come first

            'programmer frame(Bit0:R/W, Bit1:Sions 0, Bit2:Sion1)
            'addr frame(Bits 8-11) Data frame(Bit12-27)
            'Transfer frame (20 bits)
            '   R/W  -  A3  -  A2  -  A1  -  A0  -    D15  -  D14  -  D13  -  ..  -  D0
            '    0      0      0      0      1       D15    D14    D13           D0

            ws = Data
            SendBits(0) = 0 'W/R 0 means write
            ' Frame bits 1-3 carry address bits 4-6 and bits 4-7 carry bits 0-3; address bit 7 is
            ' not sent. &H2A gives 0,0,1,0,0,1,0,1.
            SendBits(1) = (addr And &H10) \ &H10
            SendBits(2) = (addr And &H20) \ &H20
            SendBits(3) = (addr And &H40) \ &H40
            SendBits(4) = (addr And &H1) \ &H1
            SendBits(5) = (addr And &H2) \ &H2
            SendBits(6) = (addr And &H4) \ &H4
            SendBits(7) = (addr And &H8) \ &H8

            ' LSB REGFIRST
            For i = 8 To 15
                ' Only the low 8 bits of Data are framed, least significant first.
                SendBits(i) = ws And 1
                ws >>= 1
            Next i
            '........................................................
            IntrfExt.SetRegister(addr, Data, SendBits)
        End If
    End Sub

    Public Function GetRegBits(ByVal addr As Short, ByVal mask As Short) As Short Implements iPreampIO.GetRegBits
        GetRegBits = IntrfExt.GetRegBits(mask, GetRegister(addr))
    End Function

    'get integer formatted of value(16 bits)
    Public Function GetRegister(ByVal Addr As Short) As Short Implements iPreampIO.GetRegister
        ' Reads are not gated by daughterCardCheckFlag; frame bit 0 is 1 for read.
        Dim ReceiveBits(7) As Short
        Dim SendBits(7) As Short


        '___________________________________READ_____________________

        'Send Register Address to be read
        SendBits(0) = 1  'W/R 1 means Read 
        SendBits(1) = (Addr And &H10) \ &H10
        SendBits(2) = (Addr And &H20) \ &H20
        SendBits(3) = (Addr And &H40) \ &H40

        SendBits(4) = (Addr And &H1) \ &H1
        SendBits(5) = (Addr And &H2) \ &H2
        SendBits(6) = (Addr And &H4) \ &H4
        SendBits(7) = (Addr And &H8) \ &H8

        'Send Read Command
        IntrfExt.GetRegister(SendBits, ReceiveBits)
        Dim i As Int32
        Dim regValue As Int32 = 0
        Dim bitValue As Int32 = 1

        'Concatenating the receiveBits(bit0,bit1,bit2,..., etc) to regValue 
        For i = 0 To UBound(ReceiveBits)
            ' ReceiveBits(0) is the least significant bit and any nonzero entry counts as 1, so
            ' 1,0,1,0,0,0,0,0 gives 5 and results stay within 0-255.
            If ReceiveBits(i) Then regValue = regValue Or bitValue
            bitValue <<= 1
        Next i

        Return CShort(regValue)

    End Function

End Class
