' Stand-in for the inclinometer probe, the device that InPort talks to on COM8 (57600 baud).
' It runs on the far end of a socat pseudo-terminal pair whose near end InPort opens as COM8:
'   socat pty,raw,echo=0,link=/COM8 pty,raw,echo=0,link=PROBE
'   mono Probe.exe port=PROBE readings=readings.txt
' It answers commands that end in a carriage return:
'   S  two fob replies, 3 s apart (short text; InPort only counts them);
'   C  the calibration frame, 116 bytes, laid out as FormUse1.calsHandler decodes it:
'      0 "C"; 1-2 probe number; 3 units M or E; 4-5 day, 6-7 month, 8-9 year; 10-11 samples
'      (big-endian words); 12-35 AP0..AP5, 36-59 BP0..BP5, 60-83 AC0..AC5, 84-107 BC0..BC5 (4 bytes
'      each: top bit of the first byte the sign, the rest of it the integer part, the next three
'      bytes the fraction x 10,000,000); 108-111 A0Offset, 112-115 B0Offset (4 bytes each: top bit
'      the sign, a 15-bit integer word and a fraction word in ten-thousandths, all over 10);
'   D  one reading frame, 14 bytes: 0 "R"; 1-2 A0, 3-4 A180, 5-6 B0, 7-8 B180 counts (big-endian
'      words); 9-12 zero; 13 the battery byte (InPort shows (byte + 5) / 5.12 volts).
' Settings, key=value on the command line (default in brackets):
'   port (PROBE): the far end's path; readings (readings.txt): the readings file;
'   probe (1234); units (M, or E); caldate (today, as yyyy-mm-dd); samples (10); battery (56);
'   AP0..AP5 and BP0..BP5 (-125, 50, then 0): the calibration polynomials; AC0..AC5 and
'   BC0..BC5 (0): the cross-axis polynomials; A0Offset, B0Offset (0). Coefficients stay under 128
'   in size, offsets under 3276.8.
' Readings file: each D takes the next line, wrapping round at the end; the file is read again
' at each D, so it can be edited while the probe runs. Blank lines and lines starting with # are
' skipped. "A B" gives the values the survey screen shows for A and B. "A0 A180 B0 B180" gives
' each channel its own value (the screen shows about the average of an axis's two); with no
' cross-axis terms, channels of an axis more than 0.15 apart make InPort ask about an unstable
' reading.
' Values become counts by inverting InPort's calibration: volts = counts / 13106.8, and
' A = AP(avg A volts - AC(avg B volts)), B = BP(avg B volts - BC(avg A volts)).
Module Probe
    Const CountsPerVolt As Double = 13106.8
    ReadOnly S As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Dim served As Integer

    Sub Main(args As String())
        Dim defaults = "port=PROBE readings=readings.txt probe=1234 units=M samples=10 battery=56 " &
            "AP0=-125 AP1=50 BP0=-125 BP1=50 caldate=" & Date.Today.ToString("yyyy-MM-dd")
        For Each kv In defaults.Split(" "c).Concat(args)
            S(kv.Substring(0, kv.IndexOf("="c))) = kv.Substring(kv.IndexOf("="c) + 1)
        Next
        Dim rd As New FileStream(S("port"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1)
        Dim wr As New FileStream(S("port"), FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
        Console.WriteLine("probe " & S("probe") & " on " & S("port") & ", readings from " & S("readings"))
        Dim buf(255) As Byte, line As String = ""
        Dim n = rd.Read(buf, 0, buf.Length)
        Do While n > 0
            For i = 0 To n - 1
                If buf(i) = 13 OrElse buf(i) = 10 Then
                    If line.Trim() <> "" Then Answer(line.Trim().ToUpperInvariant(), wr)
                    line = ""
                Else
                    line &= ChrW(buf(i))
                End If
            Next
            n = rd.Read(buf, 0, buf.Length)
        Loop
    End Sub

    Sub Answer(cmd As String, wr As Stream)
        Console.WriteLine("got " & cmd)
        Select Case cmd(0)
            Case "S"c
                Send(wr, Text.Encoding.ASCII.GetBytes("FOB1" & vbCr))
                Thread.Sleep(3000)
                Send(wr, Text.Encoding.ASCII.GetBytes("FOB2" & vbCr))
            Case "C"c
                Send(wr, CalFrame())
            Case "D"c
                Send(wr, ReadingFrame())
        End Select
    End Sub

    Sub Send(wr As Stream, b As Byte())
        wr.Write(b, 0, b.Length)
        wr.Flush()
    End Sub

    Function Num(key As String) As Double
        If Not S.ContainsKey(key) Then Return 0
        Return Double.Parse(S(key), CultureInfo.InvariantCulture)
    End Function

    Function CalFrame() As Byte()
        Dim f As New List(Of Byte) From {AscW("C"c)}
        Dim d = Date.ParseExact(S("caldate"), "yyyy-MM-dd", CultureInfo.InvariantCulture)
        Word(f, Num("probe"))
        f.Add(AscW(S("units").ToUpperInvariant()(0)))
        Word(f, d.Day) : Word(f, d.Month) : Word(f, d.Year) : Word(f, Num("samples"))
        For Each p In {"AP", "BP", "AC", "BC"}
            For k = 0 To 5
                Dim v = Num(p & k), a = Math.Abs(v), ip = CInt(Math.Floor(a))
                Dim fr = CInt(Math.Round((a - ip) * 10000000))
                If fr >= 10000000 Then ip += 1 : fr -= 10000000
                f.AddRange({CByte(ip Or If(v < 0, 128, 0)), CByte(fr >> 16), CByte((fr >> 8) And 255), CByte(fr And 255)})
            Next
        Next
        For Each key In {"A0Offset", "B0Offset"}
            Dim v = Num(key), t = Math.Abs(v) * 10, hi = CInt(Math.Floor(t))
            Dim lo = CInt(Math.Round((t - hi) * 10000))
            If lo >= 10000 Then hi += 1 : lo -= 10000
            f.AddRange({CByte((hi >> 8) Or If(v < 0, 128, 0)), CByte(hi And 255), CByte(lo >> 8), CByte(lo And 255)})
        Next
        Return f.ToArray()
    End Function

    Function ReadingFrame() As Byte()
        Dim lines As New List(Of String)
        If File.Exists(S("readings")) Then
            For Each l In File.ReadAllLines(S("readings"))
                If l.Trim() <> "" AndAlso Not l.Trim().StartsWith("#") Then lines.Add(l.Trim())
            Next
        End If
        Dim v As Double() = {0, 0}
        If lines.Count > 0 Then
            v = Array.ConvertAll(lines(served Mod lines.Count).Split({" "c, vbTab(0)}, StringSplitOptions.RemoveEmptyEntries),
                                 Function(x) Double.Parse(x, CultureInfo.InvariantCulture))
        End If
        served += 1
        If v.Length < 4 Then v = {v(0), v(0), v(1), v(1)}
        ' Volts before the cross-axis terms, then a few fixed-point rounds for those terms.
        Dim w = {Inverse("AP", v(0)), Inverse("AP", v(1)), Inverse("BP", v(2)), Inverse("BP", v(3))}
        Dim uA = (w(0) + w(1)) / 2, uB = (w(2) + w(3)) / 2
        For r = 1 To 20
            Dim nA = (w(0) + w(1)) / 2 + Poly("AC", uB)
            uB = (w(2) + w(3)) / 2 + Poly("BC", uA)
            uA = nA
        Next
        Dim f As New List(Of Byte) From {AscW("R"c)}
        Dim counts = {w(0) + Poly("AC", uB), w(1) + Poly("AC", uB), w(2) + Poly("BC", uA), w(3) + Poly("BC", uA)}
        For Each c In counts
            Word(f, Math.Max(0, Math.Min(65535, Math.Round(c * CountsPerVolt))))
        Next
        f.AddRange({0, 0, 0, 0, CByte(Num("battery"))})
        Console.WriteLine("reading " & String.Join(" ", v) & " sent as counts " & String.Join(" ", Array.ConvertAll(counts, Function(c) Math.Round(c * CountsPerVolt))))
        Return f.ToArray()
    End Function

    Sub Word(f As List(Of Byte), v As Double)
        f.Add(CByte((CInt(v) >> 8) And 255))
        f.Add(CByte(CInt(v) And 255))
    End Sub

    Function Poly(p As String, x As Double) As Double
        Dim y = 0.0
        For k = 5 To 0 Step -1
            y = y * x + Num(p & k)
        Next
        Return y
    End Function

    ' Volts (0 to 65535 counts) at which polynomial p gives y, by bisection.
    Function Inverse(p As String, y As Double) As Double
        Dim lo = 0.0, hi = 65535 / CountsPerVolt, up = Poly(p, hi) >= Poly(p, lo)
        For i = 1 To 60
            Dim m = (lo + hi) / 2
            If (Poly(p, m) < y) = up Then lo = m Else hi = m
        Next
        Return (lo + hi) / 2
    End Function
End Module
