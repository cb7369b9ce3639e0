' LordaNiaServer: a stand-in for the model-railway control server, for trying and testing the
' LordaNia remote control here, where the real server and its layout hardware can't be had.
' It listens on 127.0.0.1 (port from the command line, default 5555), takes one client at a
' time and speaks the client's protocol: frames "[Keyword Action data]" in UTF-8 with no
' terminator, fields split by ";", entries by "|". Every answer is computed from the small
' layout held below (see Layout). Each received frame is logged as "<< ...", each sent one as
' ">> ..." (images abbreviated), notes as "-- ...". Lines typed on standard input stand for
' what happens at the server's side; "help" lists them.
' Build: cd stubs/Server && dotnet build    Run: mono bin/Debug/net48/LordaNiaServer.exe [port]
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module LordaNiaServer

    Const ServerName As String = "LordaNiaServer stand-in"
    Const PlanBreite As Integer = 30, PlanHoehe As Integer = 15

    Class Lok
        Public ID, Adr, DecTyp, MFXSid, FDAdr, VMax As Integer
        Public BR, Descr, MFXUid As String
        Public Icons(28), FDIcons(28), F(28), FDF(28) As Integer
        Public Fwd As Boolean = True, SollG, IstG As Integer
    End Class

    Class Artikel
        Public X, Y As Integer, Name, Bez, Digi, Adr As String
        Public MaSort As Integer, Kenn As String, SymNr, Main, States, State As Integer
        Public Route As Integer            ' id of the set route holding it, 0 = free
    End Class

    ' A train-number field: 1 cell (3000) or 3 cells to the right (3001, 3003, 3004).
    Class Feld
        Public X, Y, Len As Integer, Name As String
        Public LokID, Dir As Integer        ' Dir: 0 unknown, 1 facing left, 2 facing right
        Public Block As String = ""         ' "", "X", "Z", with direction "X>", "<X", ...
        Public Modul, Bit As Integer        ' its feedback contact
    End Class

    Class Route
        Public ID As Integer, Text As String, Von, Nach As Feld
        Public Arts As New List(Of Artikel), Soll As New List(Of Integer)   ' set: Arts(i).Route = ID
    End Class

    ReadOnly Lk As New Object
    ReadOnly Loks As New List(Of Lok), Arts As New List(Of Artikel), Felder As New List(Of Feld), Routen As New List(Of Route)
    ReadOnly Tasks As New SortedDictionary(Of Integer, String)
    ReadOnly Rmk(248) As Integer                  ' feedback modules 1..248, 8 contacts each
    Const RmkModule As Integer = 16               ' modules 1..16 exist on this layout
    Dim SysGo As Boolean = True, Auto As Integer = 1, Zaehler As Integer = 12
    Dim TaskNr, MsgNr As Integer
    ' Cells that are no article or field: track by character, and the special cells.
    ReadOnly Gleis() As String = {
        "",
        "",
        "",
        " [--------------------------] ",
        "          \             /     ",
        "           \           /      ",
        "            -----------       ",
        "               \              ",
        "                \             ",
        "                 --------]    "}
    Const TextX = 1, TextY = 0, AutoX = 27, AutoY = 0, CountX = 28, CountY = 0

    ' Connection state, reset for each client.
    Dim Cli As TcpClient, Strm As NetworkStream
    Dim Modus As String = ""                      ' "list" after MaList, "plan" after GPlan
    Dim RmkStart, RmkAnz As Integer, TasksOn As Boolean
    Dim SymBytes As Byte(), SymPos As Integer
    Dim PlanTeile As New List(Of String), PlanPos As Integer
    Dim Rampe As Timer

#Region "Layout"
    Sub Layout()
        ' id, series, address, decoder type (1 DCC, 2 MM, 3 mfx), mfx SID, mfx UID, km/h at step 28,
        ' description, FD decoder address (0 = none), icons of F0, F1, ..., icons of FD F0, F1, ...
        NeueLok(1, "BR 218", 18, 1, 0, "", 140, "Diesellok rot", 219, "1,2,3,4,7,0,0,0,0,0,0,0,0,0,0,0,0,9", "1,5,6")
        NeueLok(2, "BR 101", 101, 3, 5, "7FF3A2B1", 220, "E-Lok IC", 0, "1,2,8", "")
        NeueLok(3, "V 60", 60, 2, 0, "", 60, "Rangierlok", 0, "1,2,3,10", "")
        NeueLok(4, "ET 420", 420, 1, 0, "", 120, "S-Bahn", 0, "1,4", "")

        ' plan cell x, y, name, description, system, address, MaSort, Kenn, symbol, MainType, states
        NeuerArtikel(9, 3, "W1", "Weiche Einfahrt", "DCC", "1", 1, "W", 0, 2, 2)
        NeuerArtikel(14, 6, "W2", "Weiche Gleis 3/4", "DCC", "2", 2, "W", 0, 2, 2)
        NeuerArtikel(25, 3, "W3", "Weiche Ausfahrt", "DCC", "3", 3, "W", 1, 5, 2)
        NeuerArtikel(8, 3, "S1", "Einfahrsignal A", "DCC", "10", 4, "S", 100, 6, 2)
        NeuerArtikel(17, 6, "S2", "Signal Gleis 3", "DCC", "11", 5, "S", 100, 6, 2)
        NeuerArtikel(23, 3, "S3", "Ausfahrsignal B", "DCC", "12", 6, "S", 100, 6, 2)
        NeuerArtikel(2, 3, "V1", "Vorsignal A", "DCC", "13", 7, "V", 101, 9, 2)
        NeuerArtikel(17, 3, "V2", "Vorsignal B", "DCC", "14", 8, "V", 101, 9, 2)
        NeuerArtikel(12, 6, "K1", "DKW Gleis 3", "MM", "20", 9, "K", 0, 7, 4)
        NeuerArtikel(18, 9, "G1", "Gleissperre Gleis 4", "MM", "21", 10, "G", 0, 8, 3)
        NeuerArtikel(21, 9, "P1", "Entkuppler Gleis 4", "MM", "22", 11, "P", 0, 10, 2)
        NeuerArtikel(10, 1, "L1", "Bahnhofslicht", "DCC", "30", 12, "L", 0, 11, 2)

        ' first cell x, y, cells, name, locomotive on it, its direction, feedback module, bit
        Dim A = NeuesFeld(4, 3, 3, "Gleis 1", 1, 2, 1, 0)
        Dim B = NeuesFeld(20, 3, 3, "Gleis 2", 0, 0, 1, 1)
        Dim C = NeuesFeld(18, 6, 3, "Gleis 3", 2, 2, 1, 2)
        NeuesFeld(20, 9, 1, "Gleis 4", 3, 0, 1, 3)

        ' id, text, from, to, articles and the states the route sets
        NeueRoute(1, "Gleis 1 - Gleis 2", A, B, "W1=0,W3=0,S1=1,V1=1")
        NeueRoute(2, "Gleis 1 - Gleis 3", A, C, "W1=1,K1=0,W2=0,S1=1,V1=1")

        Rmk(1) = &HD : Rmk(2) = &H21 : Rmk(5) = &H80    ' contacts 1.0, 1.2, 1.3: the occupied fields
        Tasks.Add(1, "Wagen aus Gleis 4 abholen;08:15") : TaskNr = 1
    End Sub

    Sub NeueLok(id As Integer, br As String, adr As Integer, dectyp As Integer, sid As Integer, uid As String, vmax As Integer, descr As String, fdAdr As Integer, icons As String, fdIcons As String)
        Dim l As New Lok With {.ID = id, .BR = br, .Adr = adr, .DecTyp = dectyp, .MFXSid = sid, .MFXUid = uid, .VMax = vmax, .Descr = descr, .FDAdr = fdAdr}
        Dim i = 0
        For Each s In icons.Split(","c) : l.Icons(i) = Val(s) : i += 1 : Next
        i = 0
        If fdIcons <> "" Then For Each s In fdIcons.Split(","c) : l.FDIcons(i) = Val(s) : i += 1 : Next
        Loks.Add(l)
    End Sub

    Sub NeuerArtikel(x As Integer, y As Integer, name As String, bez As String, digi As String, adr As String, sort As Integer, kenn As String, sym As Integer, main As Integer, states As Integer)
        Arts.Add(New Artikel With {.X = x, .Y = y, .Name = name, .Bez = bez, .Digi = digi, .Adr = adr, .MaSort = sort, .Kenn = kenn, .SymNr = sym, .Main = main, .States = states})
    End Sub

    Function NeuesFeld(x As Integer, y As Integer, len As Integer, name As String, lok As Integer, dir As Integer, modul As Integer, bit As Integer) As Feld
        Dim f As New Feld With {.X = x, .Y = y, .Len = len, .Name = name, .LokID = lok, .Dir = dir, .Modul = modul, .Bit = bit}
        Felder.Add(f)
        Return f
    End Function

    Sub NeueRoute(id As Integer, text As String, von As Feld, nach As Feld, stell As String)
        Dim r As New Route With {.ID = id, .Text = text, .Von = von, .Nach = nach}
        For Each s In stell.Split(","c)
            r.Arts.Add(Arts.Find(Function(a) a.Name = s.Split("="c)(0)))
            r.Soll.Add(Val(s.Split("="c)(1)))
        Next
        Routen.Add(r)
    End Sub
#End Region

#Region "State as the client reads it"
    Function FindLok(id As Integer) As Lok
        Return Loks.Find(Function(l) l.ID = id)
    End Function

    Function FindArt(x As Integer, y As Integer) As Artikel
        Return Arts.Find(Function(a) a.X = x And a.Y = y)
    End Function

    Function FeldAt(x As Integer, y As Integer) As Feld
        Return Felder.Find(Function(f) f.Y = y And x >= f.X And x < f.X + f.Len)
    End Function

    Function LokZeile(l As Lok) As String     ' LokList / LokAdd entry
        Return l.ID & ";" & l.BR & ";" & l.DecTyp & ";" & l.Adr & ";" & l.MFXSid & ";" & l.MFXUid & ";" &
            l.FDAdr & ";" & If(l.FDAdr > 0, 1, 0) & ";0;"
    End Function

    Function LokInfo(l As Lok) As String
        ' Measuring points of speed steps 0..28 in km/h * 1000, forward and backward in turn,
        ' then the icons of F0..F16, FD F0..F16, F17..F28, FD F17..F28.
        Dim s As New StringBuilder(CStr(l.ID))
        For i = 0 To 28 : s.Append(";" & (l.VMax * 1000 * i \ 28) & ";" & (l.VMax * 950 * i \ 28)) : Next
        For i = 0 To 16 : s.Append(";" & l.Icons(i)) : Next
        For i = 0 To 16 : s.Append(";" & l.FDIcons(i)) : Next
        For i = 17 To 28 : s.Append(";" & l.Icons(i)) : Next
        For i = 17 To 28 : s.Append(";" & l.FDIcons(i)) : Next
        Return s.ToString()
    End Function

    Function LokState(l As Lok) As String     ' id;f|r;SollG;IstG;km/h;F0..F28
        Dim kmh = CInt(l.VMax * l.IstG / 1000 * If(l.Fwd, 1, 0.95))
        Return l.ID & ";" & If(l.Fwd, "f", "r") & ";" & l.SollG & ";" & l.IstG & ";" & kmh & ";" & String.Join(";", l.F)
    End Function

    Function FDState(l As Lok) As String      ' id;f|r;F0..F28
        Return l.ID & ";" & If(l.Fwd, "f", "r") & ";" & String.Join(";", l.FDF)
    End Function

    Function MaZeile(a As Artikel) As String  ' x;y;Name;Bez;System;Adr;MaSort;Kenn;Symbol;State
        Return a.X & ";" & a.Y & ";" & a.Name & ";" & a.Bez & ";" & a.Digi & ";" & a.Adr & ";" & a.MaSort & ";" & a.Kenn & ";" & a.SymNr & ";" & a.State
    End Function

    Function Kontakt(m As Integer, b As Integer) As Boolean
        Return (Rmk(m) And (1 << b)) <> 0
    End Function

    Function FeldText(f As Feld) As String
        If f.LokID = 0 Then Return f.Block
        ' First digit: colour code, 1 = X, 2 = Z. A 3000 cell then takes a background digit and a
        ' number of up to 3 digits; a longer field shows the text as it is.
        Dim j = If(f.Block.Contains("X"), 1, 0) + If(f.Block.Contains("Z"), 2, 0)
        Dim l = FindLok(f.LokID)
        If f.Len = 1 Then Return j & "0" & (l.Adr Mod 1000)
        Return j & If(f.Dir = 1, "<", "") & l.BR & If(f.Dir = 2, ">", "")
    End Function

    Function ZuegeImPlan() As Integer
        Return Felder.FindAll(Function(f) f.LokID > 0).Count
    End Function

    ' One plan cell as GPlanPart and GPlanUpdate carry it: x;y;Kenn;MainType;SubType;Text;Beleg.
    ' "" for an empty cell.
    Function Zelle(x As Integer, y As Integer) As String
        Dim k = "", m = -1, s = 0, t = "", b = 0
        Dim a = FindArt(x, y), f = FeldAt(x, y)
        If a IsNot Nothing Then
            k = a.Kenn : m = a.Main : s = a.State
        ElseIf f IsNot Nothing Then
            k = "R" : s = f.LokID : t = FeldText(f) : b = If(Kontakt(f.Modul, f.Bit), 8, 0)
            m = If(f.Len = 1, 3000, If(x = f.X, 3001, If(x = f.X + 1, 3003, 3004)))
        ElseIf x = TextX And y = TextY Then
            k = "T" : m = 2010 : s = 30 * 8192 + 700 : t = "255255255Bahnhof Lordania"
        ElseIf x = AutoX And y = AutoY Then
            k = "T" : m = 4010 : s = ZuegeImPlan()
        ElseIf x = CountX And y = CountY Then
            k = "C" : m = 4010 : s = Zaehler : t = "000100000255255000"
        ElseIf y < Gleis.Length AndAlso x < Gleis(y).Length AndAlso Gleis(y)(x) <> " "c Then
            m = 1 : s = "-|\/[]".IndexOf(Gleis(y)(x))
        End If
        If m < 0 Then Return ""
        Return x & ";" & y & ";" & k & ";" & m & ";" & s & ";" & t & ";" & b
    End Function
#End Region

#Region "Sending"
    Sub Log(s As String)
        Console.WriteLine(s)
        Console.Out.Flush()
    End Sub

    Sub Send(msg As String)
        SyncLock Lk
            Dim shown = msg
            If msg.StartsWith("[Reply Stream ") Then
                Dim p = msg.IndexOf(";"c, msg.IndexOf(";"c) + 1)
                shown = msg.Substring(0, p + 1) & "<" & (msg.Length - p - 2) & " base64 chars>]"
            End If
            If Strm Is Nothing Then Log(">> (no client) " & shown) : Return
            Log(">> " & shown)
            Dim bytes = Encoding.UTF8.GetBytes(msg)
            Try
                Strm.Write(bytes, 0, bytes.Length)
            Catch ex As Exception
                Log("-- send failed: " & ex.Message)
            End Try
        End SyncLock
    End Sub

    ' The length field is the count of base64 characters: the client's Pos2 lands on the "]".
    Sub SendStream(name As String, data As Byte())
        Dim b64 = Convert.ToBase64String(data)
        Send("[Reply Stream " & b64.Length & ";" & name & ";" & b64 & "]")
    End Sub

    Sub PlanUpdate(cells As IEnumerable(Of String))
        If Modus <> "plan" Then Return
        Dim z = String.Join("|", cells.Where(Function(c) c <> ""))
        If z <> "" Then Send("[Event GPlanUpdate " & z & "]")
    End Sub

    Sub ArtikelGeaendert(list As List(Of Artikel))
        If Modus = "list" Then Send("[Event MaCmd " & String.Join("|", list.Select(Function(a) a.X & ";" & a.Y & ";" & a.State)) & "]")
        PlanUpdate(list.Select(Function(a) Zelle(a.X, a.Y)))
    End Sub

    Sub FeldGeaendert(ParamArray fs As Feld())
        Dim cells As New List(Of String)
        For Each f In fs
            If f Is Nothing Then Continue For
            For i = 0 To f.Len - 1 : cells.Add(Zelle(f.X + i, f.Y)) : Next
        Next
        cells.Add(Zelle(AutoX, AutoY))
        PlanUpdate(cells)
    End Sub

    Sub RmkSenden(m As Integer)
        If m >= RmkStart And m < RmkStart + RmkAnz Then Send("[Event RMKState " & m & ";" & Rmk(m).ToString("X2") & ";" & Rmk(m).ToString("X2") & "]")
    End Sub

    Sub LokGeaendert(l As Lok)
        Send("[Event LokState " & LokState(l) & "]")
    End Sub

    Sub SendZugDirSel(x As Integer, y As Integer, l As Lok, vorhanden As Boolean)
        ' Name: ZugDirSel#SelectY#Dir1#Dir2#X#Y#LokID#present; left half of the picture = Dir1.
        SendStream("ZugDirSel#0#1#2#" & x & "#" & y & "#" & l.ID & "#" & If(vorhanden, 1, 0), Bytes(LokBild(l), ImageFormat.Png))
    End Sub
#End Region

#Region "Commands from the client"
    Sub Handle(frame As String)
        Dim inner = frame.Substring(1, frame.Length - 2)
        Dim p1 = inner.IndexOf(" "c)
        If p1 < 0 Then Return
        Dim kw = inner.Substring(0, p1), rest = inner.Substring(p1 + 1)
        Dim p2 = rest.IndexOf(" "c)
        Dim act = If(p2 < 0, rest, rest.Substring(0, p2)), daten = If(p2 < 0, "", rest.Substring(p2 + 1))
        If kw <> "Command" Then Return                       ' Info lines: taken in silence
        Dim d = daten.Split(";"c)
        Dim l As Lok = Nothing
        If act.StartsWith("Lok") Or act.StartsWith("FD") Then
            l = FindLok(Val(d(0)))
            If l Is Nothing And act <> "LokList" And act <> "LokDescrList" Then Log("-- no locomotive " & d(0)) : Return
        End If
        Select Case act
            Case "FuncIcons" : SendStream("FuncIcons", Bytes(FuncSheet(), ImageFormat.Png))
            Case "SysStatus" : Send(If(SysGo, "[Reply Go]", "[Reply Stop]"))
            Case "AutomatikState" : Send("[Reply AutomatikState " & Auto & "]")
            Case "AutomatikStart" : Auto = 2 : Send("[Event AutomatikState 2]")
            Case "AutomatikStop" : Auto = 1 : Send("[Event AutomatikState 1]")
            Case "TaskEnable"
                TasksOn = True
                For Each t In Tasks : Send("[Event NewTask " & t.Key & ";" & t.Value & "]") : Next
            Case "LokList" : Send("[Reply LokList " & String.Join("|", Loks.Select(Function(x) LokZeile(x))) & "]")
            Case "LokDescrList" : Send("[Reply LokDescr " & String.Join("|", Loks.Select(Function(x) x.ID & ";" & x.Descr)) & "]")
            Case "LokInfo" : Send("[Reply LokInfo " & LokInfo(l) & "]")
            Case "LokState" : Send("[Reply LokState " & LokState(l) & "]")
            Case "FDState" : If l.FDAdr > 0 Then Send("[Reply FDState " & FDState(l) & "]") Else Log("-- no FD decoder")
            Case "LokSpeed" : l.SollG = Math.Max(0, Math.Min(1000, CInt(Val(d(1))))) : LokGeaendert(l)
            Case "LokFunction" : l.F(Val(d(1))) = Val(d(2)) : LokGeaendert(l)
            Case "FDFunction" : l.FDF(Val(d(1))) = Val(d(2)) : Send("[Event FDState " & FDState(l) & "]")
            Case "LokDirection"
                l.Fwd = If(d.Length > 1, d(1) = "f", Not l.Fwd)
                LokGeaendert(l)
                If l.FDAdr > 0 Then Send("[Event FDState " & FDState(l) & "]")
            Case "Stop" : SysGo = False : Send("[Event Stop]")
            Case "Go" : SysGo = True : Send("[Event Go]")
            Case "MaList"
                Modus = "list"
                Send("[Reply MaClear]")
                For i = 0 To Arts.Count - 1 Step 6
                    Send("[Reply MaList " & String.Join("|", Arts.Skip(i).Take(6).Select(Function(x) MaZeile(x))) & "]")
                Next
            Case "MaDown", "MaUp"
                Dim a = FindArt(Val(d(0)), Val(d(1)))
                If a Is Nothing Then Log("-- no article at " & daten) : Return
                If a.Route <> 0 Then
                    If act = "MaDown" Then Send("[Reply MaLock]")
                ElseIf a.Kenn = "P" Then                     ' the uncoupler acts while held
                    a.State = If(act = "MaDown", 1, 0) : ArtikelGeaendert(New List(Of Artikel) From {a})
                ElseIf act = "MaDown" Then
                    a.State = (a.State + 1) Mod a.States : ArtikelGeaendert(New List(Of Artikel) From {a})
                End If
            Case "RMKSelect"
                RmkStart = Val(d(0)) : RmkAnz = Val(d(1))
                For m = Math.Max(1, RmkStart) To Math.Min(248, RmkStart + RmkAnz - 1) : RmkSenden(m) : Next
            Case "GbSymbolsBMP"
                SymBytes = Bytes(TrackSheet(If(Val(daten) >= 4, CInt(Val(daten)), 16)), ImageFormat.Bmp) : SymPos = 0
                Send("[Reply GbSymbolsTotalLength " & SymBytes.Length & "]")
                SymbolTeil("GbSymbolsStart")
            Case "GbSymbolsNext"
                If SymBytes Is Nothing Then Return
                If SymPos < SymBytes.Length Then SymbolTeil("GbSymbolsNext") Else Send("[Reply GbSymbolsEnd]") : SymBytes = Nothing
            Case "GPlan"
                Modus = "plan"
                PlanTeile.Clear() : PlanPos = 0
                Dim cells As New List(Of String)
                For y = 0 To PlanHoehe - 1
                    For x = 0 To PlanBreite - 1
                        Dim z = Zelle(x, y)
                        If z <> "" Then cells.Add(z)
                    Next
                Next
                For i = 0 To cells.Count - 1 Step 16 : PlanTeile.Add(String.Join("|", cells.Skip(i).Take(16))) : Next
                Send("[Reply GPlanStart " & (PlanBreite - 1) & ";" & (PlanHoehe - 1) & "]")
                Send("[Reply GPlanPart " & PlanTeile(0) & "]") : PlanPos = 1
            Case "GbPlanNext"
                If PlanPos < PlanTeile.Count Then
                    Send("[Reply GPlanPart " & PlanTeile(PlanPos) & "]") : PlanPos += 1
                ElseIf PlanPos = PlanTeile.Count Then
                    Send("[Reply GPlanEnd]") : PlanPos += 1
                End If
            Case "RouteList"
                Dim f1 = FeldAt(Val(d(0)), Val(d(1))), f2 = FeldAt(Val(d(2)), Val(d(3)))
                Dim rs = Routen.FindAll(Function(r) r.Von Is f1 And r.Nach Is f2 And f1 IsNot Nothing)
                If rs.Count = 0 Then Send("[Reply NoRouteList]") Else Send("[Reply RouteList " & String.Join("|", rs.Select(Function(r) r.ID & ";" & r.Text)) & "]")
            Case "SwitchRoute" : RouteStellen(Routen.Find(Function(r) r.ID = Val(d(0))))
            Case "SetZugNr" : SetZugNr(Val(d(0)), Val(d(1)), Val(d(2)), d(3), If(d.Length > 4, Val(d(4)), 0))
            Case "DeleteZugNr", "SetZNX", "SetZNZ", "SetZNNoBlock", "ChgZNBlockDir"
                Dim f = FeldAt(Val(d(0)), Val(d(1)))
                If f Is Nothing Then Log("-- no train-number field at " & daten) : Return
                Select Case act
                    Case "DeleteZugNr" : f.LokID = 0 : f.Dir = 0
                    Case "SetZNX" : f.Block = "X"
                    Case "SetZNZ" : f.Block = "Z"
                    Case "SetZNNoBlock" : f.Block = ""
                    Case Else                                   ' X -> X> -> <X -> X
                        Dim c = f.Block.Trim("<"c, ">"c)
                        If c <> "" Then f.Block = If(f.Block = c, c & ">", If(f.Block.EndsWith(">"), "<" & c, c))
                End Select
                FeldGeaendert(f)
            Case "SetCounter"
                If Val(d(0)) = CountX And Val(d(1)) = CountY Then Zaehler = Val(d(2)) : PlanUpdate({Zelle(CountX, CountY)})
            Case "MessageDone" : Log("-- message " & d(0) & " answered " & Choose(Val(d(1)), "OK/Yes", "No", "Cancel"))
            Case Else : Log("-- unknown command " & act)
        End Select
    End Sub

    Sub SymbolTeil(name As String)
        Dim n = Math.Min(32768, SymBytes.Length - SymPos)
        Dim teil(n - 1) As Byte
        Array.Copy(SymBytes, SymPos, teil, 0, n) : SymPos += n
        SendStream(name, teil)
    End Sub

    Sub RouteStellen(r As Route)
        If r Is Nothing Then Log("-- no such route") : Return
        If r.Arts.Exists(Function(a) a.Route <> 0 And a.Route <> r.ID) Then Send("[Reply MaLock]") : Return
        Dim geaendert As New List(Of Artikel)
        For i = 0 To r.Arts.Count - 1
            r.Arts(i).Route = r.ID
            If r.Arts(i).State <> r.Soll(i) Then r.Arts(i).State = r.Soll(i) : geaendert.Add(r.Arts(i))
        Next
        Log("-- route " & r.ID & " set; 'release' frees it")
        If geaendert.Count > 0 Then ArtikelGeaendert(geaendert)
    End Sub

    Sub SetZugNr(x As Integer, y As Integer, id As Integer, art As String, dir As Integer)
        Dim f = FeldAt(x, y), l = FindLok(id)
        If f Is Nothing Or l Is Nothing Then Log("-- no field or locomotive") : Return
        Dim anderes = Felder.Find(Function(o) o.LokID = id And o IsNot f)
        If art = "PIC" And anderes IsNot Nothing Then
            Send("[Reply SetZugNrUsed " & x & ";" & y & ";" & id & "]")
        ElseIf art = "PIC" Or art = "force" Then
            SendZugDirSel(x, y, l, anderes IsNot Nothing)
        ElseIf art = "FORCE" Then
            If anderes IsNot Nothing Then anderes.LokID = 0 : anderes.Dir = 0
            f.LokID = id : f.Dir = dir
            FeldGeaendert(f, anderes)
        End If
    End Sub
#End Region

#Region "Lines typed at the server's side"
    Const Hilfe As String =
        "commands:" & vbLf &
        "  msg <1|2|3> <text>      Message event: 1 OK, 2 Yes/No, 3 Yes/No/Cancel" & vbLf &
        "  task add <text>         NewTask event" & vbLf &
        "  task remove <id>        RemoveTask event" & vbLf &
        "  task clear              RemoveAllTasks event" & vbLf &
        "  contact <module> <bit>  toggle feedback contact (module 1..16, bit 0..7)" & vbLf &
        "  lokadd <series> <addr>  LokAdd event for a new locomotive" & vbLf &
        "  stop | go               track power off / on (Stop / Go event)" & vbLf &
        "  auto <0|1|2>            AutomatikState event: 0 none, 1 ready, 2 running" & vbLf &
        "  release                 free all set routes" & vbLf &
        "  disconnect              Disconnect event, then close the connection" & vbLf &
        "  quit                    end the server"

    Sub Eingabe(z As String)
        Dim w = z.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If w.Length = 0 Then Return
        Dim rest2 = If(w.Length > 2, String.Join(" ", w.Skip(2)), "")
        Select Case w(0).ToLower()
            Case "help" : Log(Hilfe)
            Case "msg"
                MsgNr += 1
                Send("[Event Message " & MsgNr & ";" & Sauber(rest2) & ";" & Val(w(1)) & "]")
            Case "task"
                Select Case If(w.Length > 1, w(1), "")
                    Case "add"
                        TaskNr += 1 : Tasks(TaskNr) = Sauber(rest2) & ";" & Now.ToString("HH:mm")
                        If TasksOn Then Send("[Event NewTask " & TaskNr & ";" & Tasks(TaskNr) & "]")
                    Case "remove"
                        Tasks.Remove(Val(w(2)))
                        If TasksOn Then Send("[Event RemoveTask " & Val(w(2)) & "]")
                    Case "clear"
                        Tasks.Clear()
                        If TasksOn Then Send("[Event RemoveAllTasks]")
                    Case Else : Log(Hilfe)
                End Select
            Case "contact"
                Dim m = CInt(Val(w(1))), b = CInt(Val(w(2)))
                If m < 1 Or m > RmkModule Or b < 0 Or b > 7 Then Log("-- modules 1.." & RmkModule & ", bits 0..7") : Return
                Rmk(m) = Rmk(m) Xor (1 << b)
                Log("-- contact " & m & "." & b & If(Kontakt(m, b), " on", " off"))
                RmkSenden(m)
                For Each f In Felder.FindAll(Function(x) x.Modul = m And x.Bit = b)
                    If Modus = "plan" Then Send("[Event ZnUpdate " & f.X & ";" & f.Y & ";" & If(Kontakt(m, b), 8, 0) & "]")
                Next
            Case "lokadd"
                If w.Length < 3 Then Log(Hilfe) : Return
                Dim id = Loks.Max(Function(x) x.ID) + 1
                NeueLok(id, Sauber(String.Join(" ", w.Skip(1).Take(w.Length - 2))), Val(w(w.Length - 1)), 1, 0, "", 100, "neu", 0, "1,2", "")
                Send("[Event LokAdd " & LokZeile(FindLok(id)) & "]")
            Case "stop" : SysGo = False : Send("[Event Stop]")
            Case "go" : SysGo = True : Send("[Event Go]")
            Case "auto" : Auto = Val(w(1)) : Send("[Event AutomatikState " & Auto & "]")
            Case "release"
                For Each a In Arts : a.Route = 0 : Next
                Log("-- all routes free")
            Case "disconnect"
                Send("[Event Disconnect]")
                If Cli IsNot Nothing Then Cli.Close()
            Case "quit" : Environment.Exit(0)
            Case Else : Log("-- unknown input; type help")
        End Select
    End Sub

    Function Sauber(s As String) As String    ' keep the frame intact
        Return s.Replace(";", ",").Replace("|", "/").Replace("[", "(").Replace("]", ")")
    End Function

    Sub Konsole()
        Do
            Dim z = Console.ReadLine()
            If z Is Nothing Then Return                          ' no standard input: go on without
            SyncLock Lk
                Try
                    Eingabe(z)
                Catch ex As Exception
                    Log("-- " & ex.Message)
                End Try
            End SyncLock
        Loop
    End Sub

    ' Every 250 ms each locomotive's actual speed moves towards its target while the power is on.
    Sub Fahren(o As Object)
        SyncLock Lk
            If Not SysGo Then Return
            For Each l In Loks
                If l.IstG <> l.SollG Then l.IstG += Math.Max(-100, Math.Min(100, l.SollG - l.IstG)) : LokGeaendert(l)
            Next
        End SyncLock
    End Sub
#End Region

#Region "Pictures (blank placeholders)"
    Function Bytes(b As Bitmap, format As ImageFormat) As Byte()
        Using ms As New MemoryStream
            b.Save(ms, format) : b.Dispose()
            Return ms.ToArray()
        End Using
    End Function

    ' Function icons on a 19-pixel grid: icon n at x = n * 19 + 1, row 0 (y 0..18) off, row 1 on.
    ' The off row's background is the colour at (3, 2), which the client turns into its button
    ' colour.
    Function FuncSheet() As Bitmap
        Dim bmp As New Bitmap(32 * 19 + 1, 38)
        Using g = Graphics.FromImage(bmp)
            g.Clear(Color.Magenta)
            g.FillRectangle(New SolidBrush(Color.FromArgb(255, 190, 0)), 0, 19, bmp.Width, 19)
            For n = 1 To 31
                Dim c = Color.FromArgb(40 + n * 53 Mod 200, 40 + n * 97 Mod 200, 40 + n * 31 Mod 200)
                Dim r As New Rectangle(n * 19 + 5, 4, 10, 10)
                If n Mod 2 = 0 Then g.DrawEllipse(Pens.LightGray, r) Else g.DrawRectangle(Pens.LightGray, r)
                r.Offset(0, 19)
                If n Mod 2 = 0 Then g.FillEllipse(New SolidBrush(c), r) Else g.FillRectangle(New SolidBrush(c), r)
            Next
        End Using
        Return bmp
    End Function

    ' Track symbols: tile (MainType, SubType) of s x s pixels at (m * (s + 1) + 1, st * (s + 1) + 1);
    ' 24 x 16 tiles, tile (0, 0) is the background. 1 track (- | \ / [ ]), 2..5 switches with the
    ' branch to lower right, upper right, upper left, lower left (state 0 straight, 1 branch),
    ' 6 signal, 7 double slip (4 states), 8 track lock (3), 9 distant signal, 10 uncoupler, 11 lamp.
    Function TrackSheet(s As Integer) As Bitmap
        Dim bmp As New Bitmap(24 * (s + 1) + 1, 16 * (s + 1) + 1, PixelFormat.Format24bppRgb)
        Using g = Graphics.FromImage(bmp)
            g.Clear(Color.FromArgb(48, 48, 48))
            For m = 1 To 11
                For st = 0 To 5
                    g.ResetTransform()
                    g.TranslateTransform(m * (s + 1) + 1, st * (s + 1) + 1)
                    g.SetClip(New Rectangle(0, 0, s, s))
                    Kachel(g, m, st, s)
                    g.ResetClip()
                Next
            Next
        End Using
        Return bmp
    End Function

    Sub Kachel(g As Graphics, m As Integer, st As Integer, s As Integer)
        Dim c = s / 2.0F, w = Math.Max(1, s \ 6)
        Dim hell As New Pen(Color.Silver, w), an As New Pen(Color.Yellow, w), aus As New Pen(Color.FromArgb(100, 100, 100), w)
        Dim L As New PointF(0, c), R As New PointF(s, c), T As New PointF(c, 0), B As New PointF(c, s), Mi As New PointF(c, c)
        Dim Ecke() = {New PointF(s, s), New PointF(s, 0), New PointF(0, 0), New PointF(0, s)}
        Dim Marke() As Color = Nothing
        Select Case m
            Case 1
                Select Case st
                    Case 0 : g.DrawLine(hell, L, R)
                    Case 1 : g.DrawLine(hell, T, B)
                    Case 2 : g.DrawLine(hell, Ecke(2), Ecke(0))
                    Case 3 : g.DrawLine(hell, Ecke(3), Ecke(1))
                    Case 4 : g.DrawLine(hell, Mi, R) : g.DrawLine(hell, c, c / 2, c, c * 1.5F)
                    Case 5 : g.DrawLine(hell, L, Mi) : g.DrawLine(hell, c, c / 2, c, c * 1.5F)
                End Select
            Case 2 To 5
                If st > 1 Then Return
                g.DrawLine(If(st = 0, an, aus), L, R)
                g.DrawLine(If(st = 1, an, aus), Mi, Ecke(m - 2))
            Case 7
                If st > 3 Then Return
                g.DrawLine(aus, L, R) : g.DrawLine(aus, Ecke(2), Ecke(0))
                If st = 0 Then g.DrawLine(an, L, R)
                If st = 1 Then g.DrawLine(an, Ecke(2), Ecke(0))
                If st = 2 Then g.DrawLine(an, L, Mi) : g.DrawLine(an, Mi, Ecke(0))
                If st = 3 Then g.DrawLine(an, Ecke(2), Mi) : g.DrawLine(an, Mi, R)
            Case 6 : Marke = {Color.Red, Color.Lime}
            Case 8 : Marke = {Color.Red, Color.Yellow, Color.Lime}
            Case 9 : Marke = {Color.Orange, Color.Lime}
            Case 10 : Marke = {Color.Gray, Color.Orange}
            Case 11 : Marke = {Color.DimGray, Color.Yellow}
        End Select
        If Marke Is Nothing OrElse st >= Marke.Length Then Return
        If m <> 11 Then g.DrawLine(hell, L, R)
        Using br As New SolidBrush(Marke(st))
            If m = 8 Or m = 10 Then g.FillRectangle(br, s / 4.0F, s / 8.0F, s / 2.0F, s / 3.0F) Else g.FillEllipse(br, s / 4.0F, 0, s / 2.0F, s / 2.0F)
        End Using
    End Sub

    ' The picture of ZugDirSel: the locomotive across two halves, left half = Dir1, right = Dir2.
    Function LokBild(l As Lok) As Bitmap
        Dim bmp As New Bitmap(160, 48)
        Using g = Graphics.FromImage(bmp)
            g.FillRectangle(Brushes.LightSteelBlue, 0, 0, 80, 48)
            g.FillRectangle(Brushes.LightGreen, 80, 0, 80, 48)
            g.FillRectangle(New SolidBrush(Color.FromArgb(l.ID * 70 Mod 256, 60, 200 - l.ID * 40 Mod 200)), 20, 14, 120, 20)
            g.FillPolygon(Brushes.Black, {New Point(4, 24), New Point(14, 14), New Point(14, 34)})
            g.FillPolygon(Brushes.Black, {New Point(156, 24), New Point(146, 14), New Point(146, 34)})
        End Using
        Return bmp
    End Function
#End Region

    Sub Serve(c As TcpClient)
        SyncLock Lk
            Cli = c : Strm = c.GetStream()
            Modus = "" : RmkStart = 0 : RmkAnz = 0 : TasksOn = False : SymBytes = Nothing
            Send("[Reply Connect " & ServerName & "]")
        End SyncLock
        Dim dec = Encoding.UTF8.GetDecoder(), buf(8191) As Byte, chars(8192) As Char, rest As New StringBuilder
        Do
            Dim n As Integer
            Try
                n = c.GetStream().Read(buf, 0, buf.Length)
            Catch
                n = 0
            End Try
            If n <= 0 Then Exit Do
            rest.Append(chars, 0, dec.GetChars(buf, 0, n, chars, 0))
            Do
                Dim t = rest.ToString(), a = t.IndexOf("["c), e = If(a >= 0, t.IndexOf("]"c, a), -1)
                If e < 0 Then Exit Do
                rest.Remove(0, e + 1)
                Log("<< " & t.Substring(a, e - a + 1))
                SyncLock Lk
                    Try
                        Handle(t.Substring(a, e - a + 1))
                    Catch ex As Exception
                        Log("-- error: " & ex.Message)
                    End Try
                End SyncLock
            Loop
        Loop
        SyncLock Lk
            Strm = Nothing : Cli = Nothing : Modus = ""
        End SyncLock
        c.Close()
        Log("-- client gone")
    End Sub

    Sub Main(args As String())
        Dim port = If(args.Length > 0, CInt(Val(args(0))), 5555)
        Layout()
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Log("-- " & ServerName & " on 127.0.0.1:" & port & "; type help")
        Dim t As New Thread(AddressOf Konsole) With {.IsBackground = True}
        t.Start()
        Rampe = New Timer(AddressOf Fahren, Nothing, 250, 250)
        Do
            Dim c = listener.AcceptTcpClient()
            Log("-- client " & c.Client.RemoteEndPoint.ToString())
            Serve(c)
        Loop
    End Sub

End Module
