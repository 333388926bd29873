' Stands in for the charting program that drives the IB Data Feed through named shared memory.
' It maps the feed's maps by name (through the kernel32 stand-in under Mono), writes the request
' block of SMIBI, changes the alive byte (SMIBI 1) every second, takes typed commands on stdin (a
' pipe works too) and prints what the feed wrote. Usage: ChartStandIn.exe [spx] (the argument spx
' sets SPXMode). It writes no edition flags and member level 0: membership and editions are the
' real charting program's to give. Type "help" for the commands.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Linq

Namespace IB_Data_Feed
Module ChartStandIn
    <DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Auto)>
    Private Function CreateFileMapping(hFile As IntPtr, lpAttributes As IntPtr, flProtect As UInteger, dwMaximumSizeHigh As UInteger, dwMaximumSizeLow As UInteger, lpName As String) As IntPtr
    End Function
    <DllImport("kernel32", SetLastError:=True)>
    Private Function MapViewOfFile(hFileMappingObject As IntPtr, dwDesiredAccess As UInteger, dwFileOffsetHigh As UInteger, dwFileOffsetLow As UInteger, dwNumberOfBytesToMap As UIntPtr) As IntPtr
    End Function
    <DllImport("kernel32", SetLastError:=True)>
    Private Function UnmapViewOfFile(lpBaseAddress As IntPtr) As Boolean
    End Function
    <DllImport("kernel32", SetLastError:=True)>
    Private Function CloseHandle(hObject As IntPtr) As Boolean
    End Function

    ' SMIBI request block, as Requests.vb reads it. Areas: stock list at 30, bar requests and hawk
    ' list at the pointers written to 17 and 21; each ends with its version byte (kept below 128,
    ' since the feed decodes the areas as UTF-8 text).
    Private Const MaxStocks As Integer = 50
    Private Const CodeSize As Integer = 5
    Private Const StockArea As Integer = 30
    Private Const StockAreaLength As Integer = (CodeSize + 1) * MaxStocks + 1
    Private Const BarArea As Integer = StockArea + StockAreaLength
    Private Const BarAreaLength As Integer = (CodeSize + 2) * MaxStocks + 1
    Private Const HawkArea As Integer = BarArea + BarAreaLength
    ' SMHP history layout for the feed's 80 stock codes (InitCommonObjects).
    Private Const FeedStockCodes As Integer = 80
    Private Const HistBarsBase As Integer = 4401 + 5 * FeedStockCodes + (FeedStockCodes + 1) + 390 * FeedStockCodes

    Private ReadOnly MapHandles As New List(Of IntPtr)
    Private IBI, IBO, HP, AT, ATOut, LUX As IntPtr
    Private ReadOnly ReloadCodes As New List(Of String)
    Private ReadOnly ReloadCounters As New Dictionary(Of String, Integer)

    Private Function Map(Name As String, Size As UInteger) As IntPtr
        Dim h As IntPtr = CreateFileMapping(New IntPtr(-1), IntPtr.Zero, &H4UI, 0UI, Size, Name)
        If h = IntPtr.Zero Then Throw New ComponentModel.Win32Exception
        MapHandles.Add(h)
        Map = MapViewOfFile(h, &HF001FUI, 0UI, 0UI, UIntPtr.Zero)
        If Map = IntPtr.Zero Then Throw New ComponentModel.Win32Exception
    End Function
    Private Function Text(p As IntPtr, Offset As Integer, Length As Integer) As String
        Dim b(Length - 1) As Byte
        Marshal.Copy(p + Offset, b, 0, Length)
        Return Encoding.UTF8.GetString(b).Replace(ChrW(0), " ")
    End Function
    Private Sub SetText(p As IntPtr, Offset As Integer, Value As String)
        Dim b As Byte() = Encoding.UTF8.GetBytes(Value)
        Marshal.Copy(b, 0, p + Offset, b.Length)
    End Sub
    Private Function Single4(p As IntPtr, Offset As Integer) As Single
        Return BitConverter.ToSingle(BitConverter.GetBytes(Marshal.ReadInt32(p, Offset)), 0)
    End Function
    ''' <summary>
    ''' Writes a comma list padded to the area, then the area's version byte, then the version
    ''' byte in the 9..14 block that tells the feed to read it.
    ''' </summary>
    Private Sub WriteArea(Area As Integer, AreaLength As Integer, Body As String, VersionOffset As Integer)
        Dim v As Byte = CByte(Marshal.ReadByte(IBI, VersionOffset) Mod 127 + 1)
        SetText(IBI, Area, Left(Body & Space(AreaLength), AreaLength - 1))
        Marshal.WriteByte(IBI, Area + AreaLength - 1, v)
        Marshal.WriteByte(IBI, VersionOffset, v)
    End Sub
    Private Function CodeList(Words As String()) As String
        Return UCase(String.Join(",", Words.Skip(1)))
    End Function
    Private Function FindSlot(Base As Integer, Count As Integer, Size As Integer, Code As String) As Integer
        For i As Integer = 1 To Count
            If Trim(Text(HP, Base + (i - 1) * Size, 5)) = Code Then Return i
        Next
        Return 0
    End Function
    Private Function Bar(p As IntPtr, Offset As Integer) As String
        Return String.Format("time {0} O {1} H {2} L {3} C {4} vol {5}", TimeSpan.FromSeconds(Marshal.ReadInt32(p, Offset)),
                             Marshal.ReadInt32(p, Offset + 4) / 100, Marshal.ReadInt32(p, Offset + 8) / 100,
                             Marshal.ReadInt32(p, Offset + 12) / 100, Marshal.ReadInt32(p, Offset + 16) / 100, Marshal.ReadInt32(p, Offset + 20))
    End Function
    Private Sub Records(Offset As Integer, Count As Integer)
        For i As Integer = 0 To Count - 1
            Dim r As Integer = Offset + i * 28
            Console.WriteLine("  conId {0} delta {1} strike {2} price {3} seconds {4} iv {5} volume {6}", Marshal.ReadInt32(ATOut, r),
                              Marshal.ReadInt32(ATOut, r + 4), Single4(ATOut, r + 8), Single4(ATOut, r + 12), Marshal.ReadInt32(ATOut, r + 16),
                              Single4(ATOut, r + 20), Marshal.ReadInt32(ATOut, r + 24))
        Next
    End Sub

    Private Sub Command(Line As String)
        Dim w As String() = Line.Split({" "c, ","c, ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
        If w.Length = 0 Then Exit Sub
        Dim Code As String = If(w.Length > 1, UCase(w(1)), "")
        Select Case LCase(w(0))
            Case "stocks"       ' stocks CODE CODE ... (none clears the list)
                WriteArea(StockArea, StockAreaLength, CodeList(w), 9)
            Case "current"      ' current CODE
                SetText(IBI, 25, Left(Code & Space(5), 5))
                Marshal.WriteByte(IBI, 11, CByte(Marshal.ReadByte(IBI, 11) Mod 254 + 1))
            Case "cmd"          ' cmd NAME|VALUE, then back to 0 after 2 s
                Dim c As CommandCodes
                If Not [Enum].TryParse(If(w.Length > 1, w(1), ""), True, c) OrElse c = 0 Then
                    Console.WriteLine("unknown command; names: " & String.Join(" ", [Enum].GetNames(GetType(CommandCodes))))
                    Exit Sub
                End If
                Marshal.WriteByte(IBI, 13, CByte(c))
                Console.WriteLine("sent " & c.ToString & " = " & CByte(c).ToString)
                ' The feed acts on a change of the byte, read each second. Going back to 0 lets the
                ' same command be sent again and keeps a restarted feed from acting on an old one.
                Threading.Thread.Sleep(2000)
                Marshal.WriteByte(IBI, 13, 0)
            Case "reload"       ' reload CODE: counter 1 queues history, higher renews history, bars and ticks
                If Not ReloadCodes.Contains(Code) Then
                    If ReloadCodes.Count >= MaxStocks Or Code = "" Then Exit Sub
                    ReloadCodes.Add(Code)
                    ReloadCounters(Code) = 0
                End If
                ReloadCounters(Code) += 1
                ' Counter bytes stay below 128 as well: n is sent as (n \ 128) * 256 + n Mod 128.
                Dim sb As New StringBuilder
                For Each rc As String In ReloadCodes
                    sb.Append(Left(rc & Space(5), 5)).Append(ChrW(ReloadCounters(rc) \ 128 And 127)).Append(ChrW(ReloadCounters(rc) Mod 128))
                Next
                WriteArea(BarArea, BarAreaLength, sb.ToString, 12)
                Console.WriteLine("reload " & Code & " counter " & ((ReloadCounters(Code) \ 128) * 256 + ReloadCounters(Code) Mod 128).ToString)
            Case "hawk"         ' hawk CODE CODE ... | hawk off
                If Code = "OFF" Then
                    Marshal.WriteByte(IBI, 14, 0)
                Else
                    WriteArea(HawkArea, StockAreaLength, CodeList(w), 14)
                End If
            Case "mood"         ' mood BITS (bit 0 = bad)
                Marshal.WriteByte(IBI, 10, CByte(Val(Code)))
            Case "at"           ' at COMMAND PARAMETER (1 set delta, 2 trend, 3 re-read settings)
                Marshal.WriteByte(AT, 5, CByte(Val(Code)))
                Marshal.WriteByte(AT, 6, CByte(If(w.Length > 2, Val(w(2)), 0)))
                Marshal.WriteByte(AT, 0, CByte(Marshal.ReadByte(AT, 0) Mod 255 + 1))
            Case "status"
                Console.WriteLine("SMIBO start {0} status {1} tick100 {2}; SMHP connected {3} date {4:yyyy-MM-dd} second {5} ({6}) open {7} active {8} backfill {9}",
                                  Marshal.ReadByte(IBO, 0), Marshal.ReadByte(IBO, 1), Marshal.ReadInt32(IBO, 2), Marshal.ReadByte(HP, 3),
                                  DateTime.FromOADate(Marshal.ReadInt32(HP, 4)), Marshal.ReadInt32(HP, 8), TimeSpan.FromSeconds(Marshal.ReadInt32(HP, 8)),
                                  Marshal.ReadByte(HP, 12), Marshal.ReadByte(HP, 982358), Marshal.ReadByte(HP, 4399))
            Case "tick"         ' tick CODE
                Dim s As Integer = FindSlot(20, Marshal.ReadByte(HP, 19), 11, Code)
                If s = 0 Then Console.WriteLine("tick " & Code & " none") : Exit Sub
                Dim o As Integer = 20 + (s - 1) * 11
                Console.WriteLine("tick {0} slot {1} price {2} halfseconds {3} cycle {4}", Code, s, Marshal.ReadInt32(HP, o + 5) / 100,
                                  Marshal.ReadByte(HP, o + 9) * 256 + Marshal.ReadByte(HP, o + 10), Marshal.ReadByte(HP, 18))
            Case "bar"          ' bar CODE: latest 5-second bar
                Dim s As Integer = FindSlot(1202, Marshal.ReadByte(HP, 1201), 29, Code)
                If s = 0 Then Console.WriteLine("bar " & Code & " none") : Exit Sub
                Console.WriteLine("bar {0} slot {1} {2} cycle {3}", Code, s, Bar(HP, 1202 + (s - 1) * 29 + 5), Marshal.ReadByte(HP, 1200))
            Case "hist"         ' hist CODE [N]: last N filled 1-minute bars
                Dim s As Integer = FindSlot(4401, FeedStockCodes, 5, Code)
                If s = 0 Then Console.WriteLine("hist " & Code & " none") : Exit Sub
                Dim n As Integer = If(w.Length > 2, CInt(Val(w(2))), 3)
                Dim filled As New List(Of Integer)
                For b As Integer = 1 To 390
                    If Marshal.ReadInt32(HP, HistBarsBase + (s - 1) * 9360 + (b - 1) * 24) <> 0 Then filled.Add(b)
                Next
                Console.WriteLine("hist {0} slot {1} bars {2} codes version {3} summary {4}", Code, s, filled.Count,
                                  Marshal.ReadByte(HP, 4400), Marshal.ReadByte(HP, 4401 + 5 * FeedStockCodes + s - 1))
                For Each b As Integer In filled.Skip(Math.Max(0, filled.Count - n))
                    Console.WriteLine("  bar {0} {1}", b, Bar(HP, HistBarsBase + (s - 1) * 9360 + (b - 1) * 24))
                Next
            Case "speech"
                Console.WriteLine("speech {0}: {1}", Marshal.ReadByte(HP, 980003), Text(HP, 980005, Marshal.ReadByte(HP, 980004)))
            Case "key"
                Dim i As Integer = Marshal.ReadByte(HP, 1148)
                Console.WriteLine("key index {0} key {1} modifiers {2} form {3}", i, Marshal.ReadInt16(HP, 1149 + i * 3),
                                  Marshal.ReadByte(HP, 1149 + i * 3 + 2), Trim(Text(HP, 981856, 20)))
            Case "error"
                Console.WriteLine("error {0}: id {1} code {2} {3}", Marshal.ReadByte(IBO, 6), Marshal.ReadInt32(IBO, 7),
                                  Marshal.ReadInt32(IBO, 11), Trim(Text(IBO, 15, 100)))
            Case "gems"
                Console.WriteLine("gems {0}: {1}", Marshal.ReadByte(HP, 981876), Trim(Text(HP, 981877, 480)))
            Case "change"
                Console.WriteLine("change {0} {1}; mini {2} {3}", Text(HP, 1132, 5), Marshal.ReadByte(HP, 1137),
                                  Text(HP, 1140, 5), Marshal.ReadByte(HP, 1145))
            Case "atout"
                Dim calls As Integer = Marshal.ReadByte(ATOut, 12)
                Console.WriteLine("atout {0}: SPX {1} calls {2}", Marshal.ReadByte(ATOut, 7), Single4(ATOut, 8), calls)
                Records(13, calls)
                Console.WriteLine("puts {0}", Marshal.ReadByte(ATOut, 2048))
                Records(2049, Marshal.ReadByte(ATOut, 2048))
            Case "lux"
                Console.WriteLine("lux {0}: {1} estimate {2}", Marshal.ReadByte(LUX, 0), Text(LUX, 1, 5), Single4(LUX, 8))
            Case "help"
                Console.WriteLine("write: stocks CODE..., current CODE, cmd NAME, reload CODE, hawk CODE...|off, mood N, at CMD PARAM")
                Console.WriteLine("read: status, tick CODE, bar CODE, hist CODE [N], speech, key, error, gems, change, atout, lux; quit")
            Case Else
                Console.WriteLine("unknown: " & Line & " (help lists the commands)")
        End Select
    End Sub

    Function Main(Args As String()) As Integer
        IBI = Map(SMIBIName, 12136UI)
        IBO = Map(SMIBOName, SMIBOSize)
        HP = Map(SMHPName, SMHPMinSize)
        AT = Map(SMATName, SMATSize)
        ATOut = Map(SMATOutName, SMATOutSize)
        LUX = Map(SMLUXoutName, SMLUXoutSize)

        ' The code size goes last: the feed takes the block once it is nonzero.
        Marshal.WriteByte(IBI, 2, MaxStocks)
        Marshal.WriteByte(IBI, 4, CByte(If(Args.Length > 0 AndAlso LCase(Args(0)) = "spx", 1, 0)))
        Marshal.WriteInt32(IBI, 17, BarArea)
        Marshal.WriteInt32(IBI, 21, HawkArea)
        Marshal.WriteByte(IBI, 16, 0)
        Marshal.WriteByte(IBI, 3, CodeSize)

        Dim Alive As New Threading.Timer(Sub() Marshal.WriteByte(IBI, 1, CByte((Marshal.ReadByte(IBI, 1) + 1) Mod 256)), Nothing, 0, 1000)
        Console.WriteLine("chart stand-in ready (help lists the commands)")
        Dim Line As String = Console.ReadLine()
        Do Until Line Is Nothing OrElse Trim(LCase(Line)) = "quit"
            Try
                Command(Line)
            Catch ex As Exception
                Console.WriteLine("error: " & ex.Message)
            End Try
            Line = Console.ReadLine()
        Loop
        Alive.Dispose()
        For Each p As IntPtr In {IBI, IBO, HP, AT, ATOut, LUX}
            UnmapViewOfFile(p)
        Next
        For Each h As IntPtr In MapHandles
            CloseHandle(h)
        Next
        Return 0
    End Function
End Module
End Namespace
