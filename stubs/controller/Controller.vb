' Stand-in for the Bluetooth game controller, which can't be had: it plays the controller on its
' end of the serial link, written from the utility's side of the protocol, and prints what it is
' asked. Run: mono controller.exe <its end of the link> <the utility's end> [card.vmu]
' Each line on standard input replaces the pad state: the names A B X Y START UP DOWN LEFT RIGHT
' of the buttons held, LT=n RT=n SX=n SY=n (0-255) and SLOTS=n (33 VMU, 34 rumble, 35 both).
' A frame goes out every 20 ms or so, but only while the utility's input has stayed empty for two
' checks: a live link carries no backlog, and under Mono the utility reads only during a
' handshake or a transfer, so frames would otherwise pile up ahead of each answer.
Public Class Controller
    Declare Function OpenFile Lib "libc" Alias "open" (path As String, flags As Integer) As Integer
    Declare Function BytesWaiting Lib "libc" Alias "ioctl" (fd As Integer, request As Integer, ByRef count As Integer) As Integer

    Private Shared linkIn As FileStream
    Private Shared linkOut As FileStream
    Private Shared ReadOnly writeLock As New Object
    Private Shared busy As Boolean
    Private Shared ReadOnly card(131071) As Byte
    Private Shared lastBlock As Integer = &HFFFF
    Private Shared ReadOnly blocksStored As New HashSet(Of Integer)
    Private Shared slots As Byte = 35, lt As Byte, rt As Byte, sx As Byte = 128, sy As Byte = 128
    Private Shared buttons10 As Byte = &HFF, buttons11 As Byte = &HFF

    Public Shared Sub Main(args As String())
        linkIn = New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
        linkOut = New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        Dim utilityEnd = OpenFile(args(1), &H900) 'O_RDONLY | O_NOCTTY | O_NONBLOCK, never read
        If args.Length > 2 Then
            Dim file = IO.File.ReadAllBytes(args(2))
            For i = 0 To Math.Min(file.Length, card.Length) - 4 Step 4
                For k = 0 To 3
                    card(i + k) = file(i + 3 - k) 'each 4-byte group reversed, as the link carries it
                Next
            Next
        End If
        Dim frames As New Thread(Sub() SendFrames(utilityEnd)) With {.IsBackground = True}
        frames.Start()
        Dim reader As New Thread(AddressOf ReadPackets) With {.IsBackground = True}
        reader.Start()
        Dim line = Console.ReadLine()
        While line IsNot Nothing
            SetPad(line.ToUpperInvariant().Split({" "c}, StringSplitOptions.RemoveEmptyEntries))
            line = Console.ReadLine()
        End While
    End Sub

    Private Shared Sub SetPad(words As String())
        Dim value = Function(name As String, fallback As Byte) (From w In words Where w.StartsWith(name + "=") Select CByte(w.Substring(name.Length + 1))).DefaultIfEmpty(fallback).First()
        Dim bits = Function(names As String()) CByte(Enumerable.Range(0, 8).Sum(Function(b) If(b < names.Length AndAlso words.Contains(names(b)), 0, 1 << b)))
        SyncLock writeLock
            slots = value("SLOTS", 35) : lt = value("LT", 0) : rt = value("RT", 0) : sx = value("SX", 128) : sy = value("SY", 128)
            buttons10 = bits({"", "Y", "X"})
            buttons11 = bits({"", "B", "A", "START", "UP", "DOWN", "LEFT", "RIGHT"})
        End SyncLock
        Console.WriteLine("pad: " + String.Join(" ", words) + " (slots " & slots & ")")
    End Sub

    Private Shared Sub SendFrames(utilityEnd As Integer)
        Dim wasEmpty = False
        Do
            Thread.Sleep(10)
            Dim waiting As Integer
            BytesWaiting(utilityEnd, &H541B, waiting) 'FIONREAD
            If waiting = 0 AndAlso wasEmpty Then
                SyncLock writeLock
                    If Not busy Then SendFrame()
                End SyncLock
                wasEmpty = False
            Else
                wasEmpty = waiting = 0
            End If
        Loop
    End Sub

    ' Called with writeLock held.
    Private Shared Sub SendFrame()
        Dim f(20) As Byte
        f(0) = 3 : f(1) = slots : f(3) = 8 : f(4) = 1 : f(8) = lt : f(9) = rt
        f(10) = buttons10 : f(11) = buttons11 : f(14) = sy : f(15) = sx
        f(16) = XorOf(f, 0, 16)
        f(19) = CByte(lastBlock >> 8) : f(20) = CByte(lastBlock And &HFF)
        Send(f)
    End Sub

    Private Shared Sub Send(data As Byte())
        linkOut.Write(data, 0, data.Length)
        linkOut.Flush()
    End Sub

    Private Shared Function XorOf(data As Byte(), start As Integer, count As Integer) As Byte
        Dim x As Byte = 0
        For i = start To start + count - 1
            x = x Xor data(i)
        Next
        Return x
    End Function

    Private Shared Function ReadByteFromLink() As Byte
        Dim b = linkIn.ReadByte()
        If b < 0 Then Environment.Exit(0)
        Return CByte(b)
    End Function

    Private Shared Sub ReadPackets()
        Dim p(524) As Byte
        Do
            For i = 0 To 524
                p(i) = ReadByteFromLink()
            Next
            Dim head = Text.Encoding.ASCII.GetString(p, 0, 7)
            If head = "SYNCVMU" Then
                SendCard()
            ElseIf head = "SYNCEND" Then
                Console.WriteLine("restore: ended, " & blocksStored.Count & " blocks stored")
                blocksStored.Clear()
            ElseIf 4 + 4 * p(0) > 524 OrElse p(4 + 4 * p(0)) <> XorOf(p, 0, 4 + 4 * p(0)) Then
                Console.WriteLine("bad checksum: packet ignored")
            Else
                Dim condition = BitConverter.ToString(p, 8, 4)
                Select Case p(3).ToString("X2") + " " + BitConverter.ToString(p, 4, 4)
                    Case "0E 08-00-00-00"
                        Console.WriteLine("beeper: condition " + condition)
                    Case "0E 00-01-00-00"
                        Console.WriteLine("rumble: condition " + condition)
                    Case "0C 08-00-00-00"
                        Console.WriteLine("clock: set to " + New Date(p(14) * 256 + p(15), p(13), p(12), p(19), p(18), p(17)).ToString("yyyy-MM-dd HH:mm:ss"))
                    Case "0C 04-00-00-00"
                        Console.WriteLine("icon: VMU icon written")
                    Case "0C 02-00-00-00"
                        StoreBlock(p)
                    Case Else
                        Console.WriteLine("unknown packet: " + BitConverter.ToString(p, 0, 12))
                End Select
            End If
        Loop
    End Sub

    Private Shared Sub StoreBlock(p As Byte())
        If blocksStored.Count = 0 Then Console.WriteLine("restore: receiving blocks")
        Array.Copy(p, 12, card, p(8) * 512, 512)
        blocksStored.Add(p(8))
        SyncLock writeLock
            lastBlock = p(8)
            SendFrame()
        End SyncLock
    End Sub

    ' The card goes out block by block, each acknowledged with "O" or refused with "N" (sent again).
    ' The utility empties its input right after each answer, so the next block waits a moment.
    Private Shared Sub SendCard()
        SyncLock writeLock
            busy = True
        End SyncLock
        Console.WriteLine("save: sending 256 blocks")
        Dim resent = 0
        Thread.Sleep(5)
        Send(Text.Encoding.ASCII.GetBytes("OK"))
        For block = 0 To 255
            Do
                Send({64, 87, 86, 77, 85, 0, CByte(block)}) '"@WVMU", 0, block
                If ReadByteFromLink() <> 79 Then Continue Do
                Dim data(512) As Byte
                Array.Copy(card, block * 512, data, 0, 512)
                data(512) = XorOf(data, 0, 512)
                Send(data)
                Dim answer = ReadByteFromLink()
                Thread.Sleep(5)
                If answer = 79 Then Exit Do '"O"
                resent += 1
            Loop
        Next
        Send({64, 69, 88, 73, 84, 0, 0}) '"@EXIT", 0, 0
        Console.WriteLine("save: ended, " & resent & " blocks sent again")
        SyncLock writeLock
            busy = False
        End SyncLock
    End Sub
End Class
