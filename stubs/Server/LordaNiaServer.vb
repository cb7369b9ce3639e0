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

    ReadOnly Sperre As New Object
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
    Const TextX As Integer = 1, TextY As Integer = 0, AutoX As Integer = 27, AutoY As Integer = 0, CountX As Integer = 28, CountY As Integer = 0

    ' Connection state, reset for each client.
    Dim Client As TcpClient, Datenstrom As NetworkStream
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
        Dim A As Feld = NeuesFeld(4, 3, 3, "Gleis 1", 1, 2, 1, 0)
        Dim B As Feld = NeuesFeld(20, 3, 3, "Gleis 2", 0, 0, 1, 1)
        Dim C As Feld = NeuesFeld(18, 6, 3, "Gleis 3", 2, 2, 1, 2)
        NeuesFeld(20, 9, 1, "Gleis 4", 3, 0, 1, 3)

        ' id, text, from, to, articles and the states the route sets
        NeueRoute(1, "Gleis 1 - Gleis 2", A, B, "W1=0,W3=0,S1=1,V1=1")
        NeueRoute(2, "Gleis 1 - Gleis 3", A, C, "W1=1,K1=0,W2=0,S1=1,V1=1")

        Rmk(1) = &HD                                    ' contacts 1.0, 1.2, 1.3: the occupied fields
        Rmk(2) = &H21
        Rmk(5) = &H80
        Tasks.Add(1, "Wagen aus Gleis 4 abholen;08:15")
        TaskNr = 1
    End Sub

    Sub NeueLok(ByVal ID As Integer, ByVal BR As String, ByVal Adr As Integer, ByVal DecTyp As Integer, ByVal SID As Integer, ByVal UID As String, ByVal VMax As Integer, ByVal Descr As String, ByVal FDAdr As Integer, ByVal Icons As String, ByVal FDIcons As String)
        Dim Lok As New Lok
        Lok.ID = ID
        Lok.BR = BR
        Lok.Adr = Adr
        Lok.DecTyp = DecTyp
        Lok.MFXSid = SID
        Lok.MFXUid = UID
        Lok.VMax = VMax
        Lok.Descr = Descr
        Lok.FDAdr = FDAdr
        Symbole(Icons, Lok.Icons)
        If FDIcons <> "" Then Symbole(FDIcons, Lok.FDIcons)
        Loks.Add(Lok)
    End Sub

    ' "1,2,8" into Ziel(0), Ziel(1), Ziel(2).
    Sub Symbole(ByVal Liste As String, ByVal Ziel() As Integer)
        Dim Teile() As String = Liste.Split(","c)
        For Index As Integer = 0 To Teile.Length - 1
            Ziel(Index) = Val(Teile(Index))
        Next
    End Sub

    Sub NeuerArtikel(ByVal X As Integer, ByVal Y As Integer, ByVal Name As String, ByVal Bez As String, ByVal Digi As String, ByVal Adr As String, ByVal MaSort As Integer, ByVal Kenn As String, ByVal SymNr As Integer, ByVal Main As Integer, ByVal States As Integer)
        Dim Artikel As New Artikel
        Artikel.X = X
        Artikel.Y = Y
        Artikel.Name = Name
        Artikel.Bez = Bez
        Artikel.Digi = Digi
        Artikel.Adr = Adr
        Artikel.MaSort = MaSort
        Artikel.Kenn = Kenn
        Artikel.SymNr = SymNr
        Artikel.Main = Main
        Artikel.States = States
        Arts.Add(Artikel)
    End Sub

    Function NeuesFeld(ByVal X As Integer, ByVal Y As Integer, ByVal Len As Integer, ByVal Name As String, ByVal LokID As Integer, ByVal Dir As Integer, ByVal Modul As Integer, ByVal Bit As Integer) As Feld
        Dim Feld As New Feld
        Feld.X = X
        Feld.Y = Y
        Feld.Len = Len
        Feld.Name = Name
        Feld.LokID = LokID
        Feld.Dir = Dir
        Feld.Modul = Modul
        Feld.Bit = Bit
        Felder.Add(Feld)
        Return Feld
    End Function

    Sub NeueRoute(ByVal ID As Integer, ByVal Text As String, ByVal Von As Feld, ByVal Nach As Feld, ByVal Stellung As String)
        Dim Route As New Route
        Route.ID = ID
        Route.Text = Text
        Route.Von = Von
        Route.Nach = Nach
        For Each Eintrag As String In Stellung.Split(","c)
            Dim Teile() As String = Eintrag.Split("="c)
            For Each Artikel As Artikel In Arts
                If Artikel.Name = Teile(0) Then
                    Route.Arts.Add(Artikel)
                    Exit For
                End If
            Next
            Route.Soll.Add(Val(Teile(1)))
        Next
        Routen.Add(Route)
    End Sub
#End Region

#Region "State as the client reads it"
    Function FindLok(ByVal ID As Integer) As Lok
        For Each Lok As Lok In Loks
            If Lok.ID = ID Then Return Lok
        Next
        Return Nothing
    End Function

    Function FindArt(ByVal X As Integer, ByVal Y As Integer) As Artikel
        For Each Artikel As Artikel In Arts
            If Artikel.X = X And Artikel.Y = Y Then Return Artikel
        Next
        Return Nothing
    End Function

    Function FeldAt(ByVal X As Integer, ByVal Y As Integer) As Feld
        For Each Feld As Feld In Felder
            If Feld.Y = Y And X >= Feld.X And X < Feld.X + Feld.Len Then Return Feld
        Next
        Return Nothing
    End Function

    Function LokZeile(ByVal Lok As Lok) As String     ' LokList / LokAdd entry
        Dim MitFD As Integer = 0
        If Lok.FDAdr > 0 Then MitFD = 1
        Return Lok.ID & ";" & Lok.BR & ";" & Lok.DecTyp & ";" & Lok.Adr & ";" & Lok.MFXSid & ";" & Lok.MFXUid & ";" &
            Lok.FDAdr & ";" & MitFD & ";0;"
    End Function

    Function LokInfo(ByVal Lok As Lok) As String
        ' Measuring points of speed steps 0..28 in km/h * 1000, forward and backward in turn,
        ' then the icons of F0..F16, FD F0..F16, F17..F28, FD F17..F28.
        Dim Info As New StringBuilder(CStr(Lok.ID))
        For Stufe As Integer = 0 To 28
            Info.Append(";" & (Lok.VMax * 1000 * Stufe \ 28) & ";" & (Lok.VMax * 950 * Stufe \ 28))
        Next
        For Index As Integer = 0 To 16
            Info.Append(";" & Lok.Icons(Index))
        Next
        For Index As Integer = 0 To 16
            Info.Append(";" & Lok.FDIcons(Index))
        Next
        For Index As Integer = 17 To 28
            Info.Append(";" & Lok.Icons(Index))
        Next
        For Index As Integer = 17 To 28
            Info.Append(";" & Lok.FDIcons(Index))
        Next
        Return Info.ToString()
    End Function

    Function LokState(ByVal Lok As Lok) As String     ' id;f|r;SollG;IstG;km/h;F0..F28
        Dim Faktor As Double = 0.95                     ' backward
        If Lok.Fwd Then Faktor = 1
        Dim KMH As Integer = CInt(Lok.VMax * Lok.IstG / 1000 * Faktor)
        Return Lok.ID & ";" & Fahrtrichtung(Lok) & ";" & Lok.SollG & ";" & Lok.IstG & ";" & KMH & ";" & String.Join(";", Lok.F)
    End Function

    Function FDState(ByVal Lok As Lok) As String      ' id;f|r;F0..F28
        Return Lok.ID & ";" & Fahrtrichtung(Lok) & ";" & String.Join(";", Lok.FDF)
    End Function

    Function Fahrtrichtung(ByVal Lok As Lok) As String
        If Lok.Fwd Then Return "f"
        Return "r"
    End Function

    Function MaZeile(ByVal Artikel As Artikel) As String  ' x;y;Name;Bez;System;Adr;MaSort;Kenn;Symbol;State
        Return Artikel.X & ";" & Artikel.Y & ";" & Artikel.Name & ";" & Artikel.Bez & ";" & Artikel.Digi & ";" & Artikel.Adr & ";" & Artikel.MaSort & ";" & Artikel.Kenn & ";" & Artikel.SymNr & ";" & Artikel.State
    End Function

    Function Kontakt(ByVal Modul As Integer, ByVal Bit As Integer) As Boolean
        Return (Rmk(Modul) And (1 << Bit)) <> 0
    End Function

    ' The occupied mark of a train-number cell: 8 while its contact is on.
    Function Beleg(ByVal Modul As Integer, ByVal Bit As Integer) As Integer
        If Kontakt(Modul, Bit) Then Return 8
        Return 0
    End Function

    Function FeldText(ByVal Feld As Feld) As String
        If Feld.LokID = 0 Then Return Feld.Block
        ' First digit: colour code, 1 = X, 2 = Z. A 3000 cell then takes a background digit and a
        ' number of up to 3 digits; a longer field shows the text as it is.
        Dim Farbe As Integer = 0
        If Feld.Block.Contains("X") Then Farbe += 1
        If Feld.Block.Contains("Z") Then Farbe += 2
        Dim Lok As Lok = FindLok(Feld.LokID)
        If Feld.Len = 1 Then Return Farbe & "0" & (Lok.Adr Mod 1000)
        Dim Links As String = ""
        Dim Rechts As String = ""
        If Feld.Dir = 1 Then Links = "<"
        If Feld.Dir = 2 Then Rechts = ">"
        Return Farbe & Links & Lok.BR & Rechts
    End Function

    Function ZuegeImPlan() As Integer
        Dim Anzahl As Integer = 0
        For Each Feld As Feld In Felder
            If Feld.LokID > 0 Then Anzahl += 1
        Next
        Return Anzahl
    End Function

    ' One plan cell as GPlanPart and GPlanUpdate carry it: x;y;Kenn;MainType;SubType;Text;Beleg.
    ' "" for an empty cell.
    Function Zelle(ByVal X As Integer, ByVal Y As Integer) As String
        Dim Kenn As String = ""
        Dim MainType As Integer = -1
        Dim SubType As Integer = 0
        Dim Text As String = ""
        Dim Belegt As Integer = 0
        Dim Artikel As Artikel = FindArt(X, Y)
        Dim Feld As Feld = FeldAt(X, Y)
        If Artikel IsNot Nothing Then
            Kenn = Artikel.Kenn
            MainType = Artikel.Main
            SubType = Artikel.State
        ElseIf Feld IsNot Nothing Then
            Kenn = "R"
            SubType = Feld.LokID
            Text = FeldText(Feld)
            Belegt = Beleg(Feld.Modul, Feld.Bit)
            If Feld.Len = 1 Then
                MainType = 3000
            ElseIf X = Feld.X Then
                MainType = 3001
            ElseIf X = Feld.X + 1 Then
                MainType = 3003
            Else
                MainType = 3004
            End If
        ElseIf X = TextX And Y = TextY Then
            Kenn = "T"
            MainType = 2010
            SubType = 30 * 8192 + 700
            Text = "255255255Bahnhof Lordania"
        ElseIf X = AutoX And Y = AutoY Then
            Kenn = "T"
            MainType = 4010
            SubType = ZuegeImPlan()
        ElseIf X = CountX And Y = CountY Then
            Kenn = "C"
            MainType = 4010
            SubType = Zaehler
            Text = "000100000255255000"
        ElseIf Y < Gleis.Length AndAlso X < Gleis(Y).Length AndAlso Gleis(Y)(X) <> " "c Then
            MainType = 1
            SubType = "-|\/[]".IndexOf(Gleis(Y)(X))
        End If
        If MainType < 0 Then Return ""
        Return X & ";" & Y & ";" & Kenn & ";" & MainType & ";" & SubType & ";" & Text & ";" & Belegt
    End Function
#End Region

#Region "Sending"
    Sub Log(ByVal Zeile As String)
        Console.WriteLine(Zeile)
        Console.Out.Flush()
    End Sub

    Sub Send(ByVal Message As String)
        SyncLock Sperre
            Dim Gezeigt As String = Message
            If Message.StartsWith("[Reply Stream ") Then
                Dim SemiPos As Integer = Message.IndexOf(";"c, Message.IndexOf(";"c) + 1)
                Gezeigt = Message.Substring(0, SemiPos + 1) & "<" & (Message.Length - SemiPos - 2) & " base64 chars>]"
            End If
            If Datenstrom Is Nothing Then
                Log(">> (no client) " & Gezeigt)
                Return
            End If
            Log(">> " & Gezeigt)
            Dim sendBytes As Byte() = Encoding.UTF8.GetBytes(Message)
            Try
                Datenstrom.Write(sendBytes, 0, sendBytes.Length)
            Catch ex As Exception
                Log("-- send failed: " & ex.Message)
            End Try
        End SyncLock
    End Sub

    ' The length field is the count of base64 characters: the client's Pos2 lands on the "]".
    Sub SendStream(ByVal Name As String, ByVal Daten As Byte())
        Dim Base64 As String = Convert.ToBase64String(Daten)
        Send("[Reply Stream " & Base64.Length & ";" & Name & ";" & Base64 & "]")
    End Sub

    ' The entries joined by "|" in groups of at most Anzahl, as MaList and GPlanPart carry them.
    Function Gruppen(ByVal Eintraege As List(Of String), ByVal Anzahl As Integer) As List(Of String)
        Dim Teile As New List(Of String)
        For Index As Integer = 0 To Eintraege.Count - 1 Step Anzahl
            Teile.Add(String.Join("|", Eintraege.ToArray(), Index, Math.Min(Anzahl, Eintraege.Count - Index)))
        Next
        Return Teile
    End Function

    Sub PlanUpdate(ByVal ParamArray Zellen() As String)
        If Modus <> "plan" Then Return
        Dim Gefuellt As New List(Of String)
        For Each Eintrag As String In Zellen
            If Eintrag <> "" Then Gefuellt.Add(Eintrag)
        Next
        If Gefuellt.Count > 0 Then Send("[Event GPlanUpdate " & String.Join("|", Gefuellt.ToArray()) & "]")
    End Sub

    Sub ArtikelGeaendert(ByVal ParamArray Geaendert() As Artikel)
        Dim Zustaende As New List(Of String)
        Dim Zellen As New List(Of String)
        For Each Artikel As Artikel In Geaendert
            Zustaende.Add(Artikel.X & ";" & Artikel.Y & ";" & Artikel.State)
            Zellen.Add(Zelle(Artikel.X, Artikel.Y))
        Next
        If Modus = "list" Then Send("[Event MaCmd " & String.Join("|", Zustaende.ToArray()) & "]")
        PlanUpdate(Zellen.ToArray())
    End Sub

    Sub FeldGeaendert(ByVal ParamArray Geaendert() As Feld)
        Dim Zellen As New List(Of String)
        For Each Feld As Feld In Geaendert
            If Feld IsNot Nothing Then
                For Index As Integer = 0 To Feld.Len - 1
                    Zellen.Add(Zelle(Feld.X + Index, Feld.Y))
                Next
            End If
        Next
        Zellen.Add(Zelle(AutoX, AutoY))
        PlanUpdate(Zellen.ToArray())
    End Sub

    Sub RmkSenden(ByVal Modul As Integer)
        If Modul >= RmkStart And Modul < RmkStart + RmkAnz Then
            Send("[Event RMKState " & Modul & ";" & Rmk(Modul).ToString("X2") & ";" & Rmk(Modul).ToString("X2") & "]")
        End If
    End Sub

    Sub LokGeaendert(ByVal Lok As Lok)
        Send("[Event LokState " & LokState(Lok) & "]")
    End Sub

    Sub SendZugDirSel(ByVal X As Integer, ByVal Y As Integer, ByVal Lok As Lok, ByVal Vorhanden As Boolean)
        ' Name: ZugDirSel#SelectY#Dir1#Dir2#X#Y#LokID#present; left half of the picture = Dir1.
        Dim VorhandenNr As Integer = 0
        If Vorhanden Then VorhandenNr = 1
        SendStream("ZugDirSel#0#1#2#" & X & "#" & Y & "#" & Lok.ID & "#" & VorhandenNr, Bytes(LokBild(Lok), ImageFormat.Png))
    End Sub

    ' Track power off or on, as the client's Stop and Go and the typed stop and go ask.
    Sub Strom(ByVal Ein As Boolean)
        SysGo = Ein
        If Ein Then Send("[Event Go]") Else Send("[Event Stop]")
    End Sub
#End Region

#Region "Commands from the client"
    Sub Handle(ByVal Eintrag As String)
        Dim Inhalt As String = Eintrag.Substring(1, Eintrag.Length - 2)
        Dim SpacePos As Integer = Inhalt.IndexOf(" "c)
        If SpacePos < 0 Then Return
        Dim KeyWord As String = Inhalt.Substring(0, SpacePos)
        Dim Rest As String = Inhalt.Substring(SpacePos + 1)
        Dim SpacePos2 As Integer = Rest.IndexOf(" "c)
        Dim Aktion As String = Rest
        Dim Daten As String = ""
        If SpacePos2 >= 0 Then
            Aktion = Rest.Substring(0, SpacePos2)
            Daten = Rest.Substring(SpacePos2 + 1)
        End If
        If KeyWord <> "Command" Then Return                  ' Info lines: taken in silence
        Dim NDaten() As String = Daten.Split(";"c)
        Dim Lok As Lok = Nothing
        If Aktion.StartsWith("Lok") Or Aktion.StartsWith("FD") Then
            Lok = FindLok(Val(NDaten(0)))
            If Lok Is Nothing And Aktion <> "LokList" And Aktion <> "LokDescrList" Then
                Log("-- no locomotive " & NDaten(0))
                Return
            End If
        End If
        Select Case Aktion
            Case "FuncIcons"
                SendStream("FuncIcons", Bytes(FuncSheet(), ImageFormat.Png))
            Case "SysStatus"
                If SysGo Then Send("[Reply Go]") Else Send("[Reply Stop]")
            Case "AutomatikState"
                Send("[Reply AutomatikState " & Auto & "]")
            Case "AutomatikStart"
                Auto = 2
                Send("[Event AutomatikState 2]")
            Case "AutomatikStop"
                Auto = 1
                Send("[Event AutomatikState 1]")
            Case "TaskEnable"
                TasksOn = True
                For Each Task As KeyValuePair(Of Integer, String) In Tasks
                    Send("[Event NewTask " & Task.Key & ";" & Task.Value & "]")
                Next
            Case "LokList"
                Dim Zeilen As New List(Of String)
                For Index As Integer = 0 To Loks.Count - 1
                    Zeilen.Add(LokZeile(Loks(Index)))
                Next
                Send("[Reply LokList " & String.Join("|", Zeilen.ToArray()) & "]")
            Case "LokDescrList"
                Dim Zeilen As New List(Of String)
                For Index As Integer = 0 To Loks.Count - 1
                    Zeilen.Add(Loks(Index).ID & ";" & Loks(Index).Descr)
                Next
                Send("[Reply LokDescr " & String.Join("|", Zeilen.ToArray()) & "]")
            Case "LokInfo"
                Send("[Reply LokInfo " & LokInfo(Lok) & "]")
            Case "LokState"
                Send("[Reply LokState " & LokState(Lok) & "]")
            Case "FDState"
                If Lok.FDAdr > 0 Then Send("[Reply FDState " & FDState(Lok) & "]") Else Log("-- no FD decoder")
            Case "LokSpeed"
                Lok.SollG = Math.Max(0, Math.Min(1000, CInt(Val(NDaten(1)))))
                LokGeaendert(Lok)
            Case "LokFunction"
                Lok.F(Val(NDaten(1))) = Val(NDaten(2))
                LokGeaendert(Lok)
            Case "FDFunction"
                Lok.FDF(Val(NDaten(1))) = Val(NDaten(2))
                Send("[Event FDState " & FDState(Lok) & "]")
            Case "LokDirection"
                If NDaten.Length > 1 Then
                    Lok.Fwd = (NDaten(1) = "f")
                Else
                    Lok.Fwd = Not Lok.Fwd
                End If
                LokGeaendert(Lok)
                If Lok.FDAdr > 0 Then Send("[Event FDState " & FDState(Lok) & "]")
            Case "Stop"
                Strom(False)
            Case "Go"
                Strom(True)
            Case "MaList"
                Modus = "list"
                Send("[Reply MaClear]")
                Dim Zeilen As New List(Of String)
                For Index As Integer = 0 To Arts.Count - 1
                    Zeilen.Add(MaZeile(Arts(Index)))
                Next
                For Each Teil As String In Gruppen(Zeilen, 6)
                    Send("[Reply MaList " & Teil & "]")
                Next
            Case "MaDown", "MaUp"
                Dim Artikel As Artikel = FindArt(Val(NDaten(0)), Val(NDaten(1)))
                If Artikel Is Nothing Then
                    Log("-- no article at " & Daten)
                    Return
                End If
                If Artikel.Route <> 0 Then
                    If Aktion = "MaDown" Then Send("[Reply MaLock]")
                ElseIf Artikel.Kenn = "P" Then                 ' the uncoupler acts while held
                    If Aktion = "MaDown" Then Artikel.State = 1 Else Artikel.State = 0
                    ArtikelGeaendert(Artikel)
                ElseIf Aktion = "MaDown" Then
                    Artikel.State = (Artikel.State + 1) Mod Artikel.States
                    ArtikelGeaendert(Artikel)
                End If
            Case "RMKSelect"
                RmkStart = Val(NDaten(0))
                RmkAnz = Val(NDaten(1))
                For Modul As Integer = Math.Max(1, RmkStart) To Math.Min(248, RmkStart + RmkAnz - 1)
                    RmkSenden(Modul)
                Next
            Case "GbSymbolsBMP"
                Dim Groesse As Integer = 16
                If Val(Daten) >= 4 Then Groesse = CInt(Val(Daten))
                SymBytes = Bytes(TrackSheet(Groesse), ImageFormat.Bmp)
                SymPos = 0
                Send("[Reply GbSymbolsTotalLength " & SymBytes.Length & "]")
                SymbolTeil("GbSymbolsStart")
            Case "GbSymbolsNext"
                If SymBytes Is Nothing Then Return
                If SymPos < SymBytes.Length Then
                    SymbolTeil("GbSymbolsNext")
                Else
                    Send("[Reply GbSymbolsEnd]")
                    SymBytes = Nothing
                End If
            Case "GPlan"
                Modus = "plan"
                Dim Zellen As New List(Of String)
                For Y As Integer = 0 To PlanHoehe - 1
                    For X As Integer = 0 To PlanBreite - 1
                        Dim PlanZelle As String = Zelle(X, Y)
                        If PlanZelle <> "" Then Zellen.Add(PlanZelle)
                    Next
                Next
                PlanTeile = Gruppen(Zellen, 16)
                Send("[Reply GPlanStart " & (PlanBreite - 1) & ";" & (PlanHoehe - 1) & "]")
                Send("[Reply GPlanPart " & PlanTeile(0) & "]")
                PlanPos = 1
            Case "GbPlanNext"
                If PlanPos < PlanTeile.Count Then
                    Send("[Reply GPlanPart " & PlanTeile(PlanPos) & "]")
                    PlanPos += 1
                ElseIf PlanPos = PlanTeile.Count Then
                    Send("[Reply GPlanEnd]")
                    PlanPos += 1
                End If
            Case "RouteList"
                Dim StartFeld As Feld = FeldAt(Val(NDaten(0)), Val(NDaten(1)))
                Dim ZielFeld As Feld = FeldAt(Val(NDaten(2)), Val(NDaten(3)))
                Dim Zeilen As New List(Of String)
                For Each Route As Route In Routen
                    If Route.Von Is StartFeld And Route.Nach Is ZielFeld And StartFeld IsNot Nothing Then
                        Zeilen.Add(Route.ID & ";" & Route.Text)
                    End If
                Next
                If Zeilen.Count = 0 Then
                    Send("[Reply NoRouteList]")
                Else
                    Send("[Reply RouteList " & String.Join("|", Zeilen.ToArray()) & "]")
                End If
            Case "SwitchRoute"
                Dim Gewaehlt As Route = Nothing
                For Each Route As Route In Routen
                    If Route.ID = Val(NDaten(0)) Then
                        Gewaehlt = Route
                        Exit For
                    End If
                Next
                RouteStellen(Gewaehlt)
            Case "SetZugNr"
                Dim Richtung As Integer = 0
                If NDaten.Length > 4 Then Richtung = Val(NDaten(4))
                SetZugNr(Val(NDaten(0)), Val(NDaten(1)), Val(NDaten(2)), NDaten(3), Richtung)
            Case "DeleteZugNr", "SetZNX", "SetZNZ", "SetZNNoBlock", "ChgZNBlockDir"
                Dim Feld As Feld = FeldAt(Val(NDaten(0)), Val(NDaten(1)))
                If Feld Is Nothing Then
                    Log("-- no train-number field at " & Daten)
                    Return
                End If
                Select Case Aktion
                    Case "DeleteZugNr"
                        Feld.LokID = 0
                        Feld.Dir = 0
                    Case "SetZNX"
                        Feld.Block = "X"
                    Case "SetZNZ"
                        Feld.Block = "Z"
                    Case "SetZNNoBlock"
                        Feld.Block = ""
                    Case Else                                   ' X -> X> -> <X -> X
                        Dim Block As String = Feld.Block.Trim("<"c, ">"c)
                        If Block <> "" Then
                            If Feld.Block = Block Then
                                Feld.Block = Block & ">"
                            ElseIf Feld.Block.EndsWith(">") Then
                                Feld.Block = "<" & Block
                            Else
                                Feld.Block = Block
                            End If
                        End If
                End Select
                FeldGeaendert(Feld)
            Case "SetCounter"
                If Val(NDaten(0)) = CountX And Val(NDaten(1)) = CountY Then
                    Zaehler = Val(NDaten(2))
                    PlanUpdate(Zelle(CountX, CountY))
                End If
            Case "MessageDone"
                Log("-- message " & NDaten(0) & " answered " & Choose(Val(NDaten(1)), "OK/Yes", "No", "Cancel"))
            Case Else
                Log("-- unknown command " & Aktion)
        End Select
    End Sub

    Sub SymbolTeil(ByVal Name As String)
        Dim Anzahl As Integer = Math.Min(32768, SymBytes.Length - SymPos)
        Dim Teil(Anzahl - 1) As Byte
        Array.Copy(SymBytes, SymPos, Teil, 0, Anzahl)
        SymPos += Anzahl
        SendStream(Name, Teil)
    End Sub

    Sub RouteStellen(ByVal Route As Route)
        If Route Is Nothing Then
            Log("-- no such route")
            Return
        End If
        For Each Artikel As Artikel In Route.Arts
            If Artikel.Route <> 0 And Artikel.Route <> Route.ID Then
                Send("[Reply MaLock]")
                Return
            End If
        Next
        Dim Geaendert As New List(Of Artikel)
        For Index As Integer = 0 To Route.Arts.Count - 1
            Route.Arts(Index).Route = Route.ID
            If Route.Arts(Index).State <> Route.Soll(Index) Then
                Route.Arts(Index).State = Route.Soll(Index)
                Geaendert.Add(Route.Arts(Index))
            End If
        Next
        Log("-- route " & Route.ID & " set; 'release' frees it")
        If Geaendert.Count > 0 Then ArtikelGeaendert(Geaendert.ToArray())
    End Sub

    Sub SetZugNr(ByVal X As Integer, ByVal Y As Integer, ByVal ID As Integer, ByVal Art As String, ByVal Dir As Integer)
        Dim Feld As Feld = FeldAt(X, Y)
        Dim Lok As Lok = FindLok(ID)
        If Feld Is Nothing Or Lok Is Nothing Then
            Log("-- no field or locomotive")
            Return
        End If
        Dim Anderes As Feld = Nothing                   ' the field the locomotive is on already
        For Each Eintrag As Feld In Felder
            If Eintrag.LokID = ID And Eintrag IsNot Feld Then
                Anderes = Eintrag
                Exit For
            End If
        Next
        If Art = "PIC" And Anderes IsNot Nothing Then
            Send("[Reply SetZugNrUsed " & X & ";" & Y & ";" & ID & "]")
        ElseIf Art = "PIC" Or Art = "force" Then
            SendZugDirSel(X, Y, Lok, Anderes IsNot Nothing)
        ElseIf Art = "FORCE" Then
            If Anderes IsNot Nothing Then
                Anderes.LokID = 0
                Anderes.Dir = 0
            End If
            Feld.LokID = ID
            Feld.Dir = Dir
            FeldGeaendert(Feld, Anderes)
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

    Sub Eingabe(ByVal Zeile As String)
        Dim Worte() As String = Zeile.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If Worte.Length = 0 Then Return
        Dim Rest As String = ""                         ' the words from the third on
        If Worte.Length > 2 Then Rest = String.Join(" ", Worte, 2, Worte.Length - 2)
        Select Case Worte(0).ToLower()
            Case "help"
                Log(Hilfe)
            Case "msg"
                MsgNr += 1
                Send("[Event Message " & MsgNr & ";" & Sauber(Rest) & ";" & Val(Worte(1)) & "]")
            Case "task"
                Dim Was As String = ""
                If Worte.Length > 1 Then Was = Worte(1)
                Select Case Was
                    Case "add"
                        TaskNr += 1
                        Tasks(TaskNr) = Sauber(Rest) & ";" & Now.ToString("HH:mm")
                        If TasksOn Then Send("[Event NewTask " & TaskNr & ";" & Tasks(TaskNr) & "]")
                    Case "remove"
                        Tasks.Remove(Val(Worte(2)))
                        If TasksOn Then Send("[Event RemoveTask " & Val(Worte(2)) & "]")
                    Case "clear"
                        Tasks.Clear()
                        If TasksOn Then Send("[Event RemoveAllTasks]")
                    Case Else
                        Log(Hilfe)
                End Select
            Case "contact"
                Dim Modul As Integer = CInt(Val(Worte(1)))
                Dim Bit As Integer = CInt(Val(Worte(2)))
                If Modul < 1 Or Modul > RmkModule Or Bit < 0 Or Bit > 7 Then
                    Log("-- modules 1.." & RmkModule & ", bits 0..7")
                    Return
                End If
                Rmk(Modul) = Rmk(Modul) Xor (1 << Bit)
                Dim Zustand As String = " off"
                If Kontakt(Modul, Bit) Then Zustand = " on"
                Log("-- contact " & Modul & "." & Bit & Zustand)
                RmkSenden(Modul)
                For Each Feld As Feld In Felder
                    If Feld.Modul = Modul And Feld.Bit = Bit And Modus = "plan" Then
                        Send("[Event ZnUpdate " & Feld.X & ";" & Feld.Y & ";" & Beleg(Modul, Bit) & "]")
                    End If
                Next
            Case "lokadd"
                If Worte.Length < 3 Then
                    Log(Hilfe)
                    Return
                End If
                Dim ID As Integer = 0                   ' one above the highest
                For Each Lok As Lok In Loks
                    If Lok.ID > ID Then ID = Lok.ID
                Next
                ID += 1
                NeueLok(ID, Sauber(String.Join(" ", Worte, 1, Worte.Length - 2)), Val(Worte(Worte.Length - 1)), 1, 0, "", 100, "neu", 0, "1,2", "")
                Send("[Event LokAdd " & LokZeile(FindLok(ID)) & "]")
            Case "stop"
                Strom(False)
            Case "go"
                Strom(True)
            Case "auto"
                Auto = Val(Worte(1))
                Send("[Event AutomatikState " & Auto & "]")
            Case "release"
                For Each Artikel As Artikel In Arts
                    Artikel.Route = 0
                Next
                Log("-- all routes free")
            Case "disconnect"
                Send("[Event Disconnect]")
                If Client IsNot Nothing Then Client.Close()
            Case "quit"
                Environment.Exit(0)
            Case Else
                Log("-- unknown input; type help")
        End Select
    End Sub

    Function Sauber(ByVal Text As String) As String    ' keep the frame intact
        Return Text.Replace(";", ",").Replace("|", "/").Replace("[", "(").Replace("]", ")")
    End Function

    Sub Konsole()
        Do
            Dim Zeile As String = Console.ReadLine()
            If Zeile Is Nothing Then Return                      ' no standard input: go on without
            SyncLock Sperre
                Try
                    Eingabe(Zeile)
                Catch ex As Exception
                    Log("-- " & ex.Message)
                End Try
            End SyncLock
        Loop
    End Sub

    ' Every 250 ms each locomotive's actual speed moves towards its target while the power is on.
    Sub Fahren(ByVal Zustand As Object)
        SyncLock Sperre
            If Not SysGo Then Return
            For Each Lok As Lok In Loks
                If Lok.IstG <> Lok.SollG Then
                    Lok.IstG += Math.Max(-100, Math.Min(100, Lok.SollG - Lok.IstG))
                    LokGeaendert(Lok)
                End If
            Next
        End SyncLock
    End Sub
#End Region

#Region "Pictures (blank placeholders)"
    Function Bytes(ByVal Bild As Bitmap, ByVal Bildformat As ImageFormat) As Byte()
        Using Speicher As New MemoryStream
            Bild.Save(Speicher, Bildformat)
            Bild.Dispose()
            Return Speicher.ToArray()
        End Using
    End Function

    ' Function icons on a 19-pixel grid: icon n at x = n * 19 + 1, row 0 (y 0..18) off, row 1 on.
    ' The off row's background is the colour at (3, 2), which the client turns into its button
    ' colour.
    Function FuncSheet() As Bitmap
        Dim Bild As New Bitmap(32 * 19 + 1, 38)
        Using Grafik As Graphics = Graphics.FromImage(Bild)
            Grafik.Clear(Color.Magenta)
            Grafik.FillRectangle(New SolidBrush(Color.FromArgb(255, 190, 0)), 0, 19, Bild.Width, 19)
            For Nr As Integer = 1 To 31
                Dim Farbe As Color = Color.FromArgb(40 + Nr * 53 Mod 200, 40 + Nr * 97 Mod 200, 40 + Nr * 31 Mod 200)
                Dim Rahmen As New Rectangle(Nr * 19 + 5, 4, 10, 10)
                If Nr Mod 2 = 0 Then Grafik.DrawEllipse(Pens.LightGray, Rahmen) Else Grafik.DrawRectangle(Pens.LightGray, Rahmen)
                Rahmen.Offset(0, 19)
                If Nr Mod 2 = 0 Then Grafik.FillEllipse(New SolidBrush(Farbe), Rahmen) Else Grafik.FillRectangle(New SolidBrush(Farbe), Rahmen)
            Next
        End Using
        Return Bild
    End Function

    ' Track symbols: tile (MainType, SubType) of Groesse x Groesse pixels at
    ' (MainType * (Groesse + 1) + 1, SubType * (Groesse + 1) + 1);
    ' 24 x 16 tiles, tile (0, 0) is the background. 1 track (- | \ / [ ]), 2..5 switches with the
    ' branch to lower right, upper right, upper left, lower left (state 0 straight, 1 branch),
    ' 6 signal, 7 double slip (4 states), 8 track lock (3), 9 distant signal, 10 uncoupler, 11 lamp.
    Function TrackSheet(ByVal Groesse As Integer) As Bitmap
        Dim Bild As New Bitmap(24 * (Groesse + 1) + 1, 16 * (Groesse + 1) + 1, PixelFormat.Format24bppRgb)
        Using Grafik As Graphics = Graphics.FromImage(Bild)
            Grafik.Clear(Color.FromArgb(48, 48, 48))
            For MainType As Integer = 1 To 11
                For SubType As Integer = 0 To 5
                    Grafik.ResetTransform()
                    Grafik.TranslateTransform(MainType * (Groesse + 1) + 1, SubType * (Groesse + 1) + 1)
                    Grafik.SetClip(New Rectangle(0, 0, Groesse, Groesse))
                    Kachel(Grafik, MainType, SubType, Groesse)
                    Grafik.ResetClip()
                Next
            Next
        End Using
        Return Bild
    End Function

    Sub Kachel(ByVal Grafik As Graphics, ByVal MainType As Integer, ByVal SubType As Integer, ByVal Groesse As Integer)
        Dim Mitte As Single = Groesse / 2.0F
        Dim Breite As Integer = Math.Max(1, Groesse \ 6)
        Dim Hell As New Pen(Color.Silver, Breite)
        Dim An As New Pen(Color.Yellow, Breite)
        Dim Aus As New Pen(Color.FromArgb(100, 100, 100), Breite)
        Dim Links As New PointF(0, Mitte)
        Dim Rechts As New PointF(Groesse, Mitte)
        Dim Oben As New PointF(Mitte, 0)
        Dim Unten As New PointF(Mitte, Groesse)
        Dim Mittelpunkt As New PointF(Mitte, Mitte)
        Dim Ecke() As PointF = {New PointF(Groesse, Groesse), New PointF(Groesse, 0), New PointF(0, 0), New PointF(0, Groesse)}
        Dim Marke() As Color = Nothing
        Select Case MainType
            Case 1
                Select Case SubType
                    Case 0
                        Grafik.DrawLine(Hell, Links, Rechts)
                    Case 1
                        Grafik.DrawLine(Hell, Oben, Unten)
                    Case 2
                        Grafik.DrawLine(Hell, Ecke(2), Ecke(0))
                    Case 3
                        Grafik.DrawLine(Hell, Ecke(3), Ecke(1))
                    Case 4
                        Grafik.DrawLine(Hell, Mittelpunkt, Rechts)
                        Grafik.DrawLine(Hell, Mitte, Mitte / 2, Mitte, Mitte * 1.5F)
                    Case 5
                        Grafik.DrawLine(Hell, Links, Mittelpunkt)
                        Grafik.DrawLine(Hell, Mitte, Mitte / 2, Mitte, Mitte * 1.5F)
                End Select
            Case 2 To 5
                If SubType > 1 Then Return
                If SubType = 0 Then
                    Grafik.DrawLine(An, Links, Rechts)
                    Grafik.DrawLine(Aus, Mittelpunkt, Ecke(MainType - 2))
                Else
                    Grafik.DrawLine(Aus, Links, Rechts)
                    Grafik.DrawLine(An, Mittelpunkt, Ecke(MainType - 2))
                End If
            Case 7
                If SubType > 3 Then Return
                Grafik.DrawLine(Aus, Links, Rechts)
                Grafik.DrawLine(Aus, Ecke(2), Ecke(0))
                Select Case SubType
                    Case 0
                        Grafik.DrawLine(An, Links, Rechts)
                    Case 1
                        Grafik.DrawLine(An, Ecke(2), Ecke(0))
                    Case 2
                        Grafik.DrawLine(An, Links, Mittelpunkt)
                        Grafik.DrawLine(An, Mittelpunkt, Ecke(0))
                    Case 3
                        Grafik.DrawLine(An, Ecke(2), Mittelpunkt)
                        Grafik.DrawLine(An, Mittelpunkt, Rechts)
                End Select
            Case 6
                Marke = New Color() {Color.Red, Color.Lime}
            Case 8
                Marke = New Color() {Color.Red, Color.Yellow, Color.Lime}
            Case 9
                Marke = New Color() {Color.Orange, Color.Lime}
            Case 10
                Marke = New Color() {Color.Gray, Color.Orange}
            Case 11
                Marke = New Color() {Color.DimGray, Color.Yellow}
        End Select
        If Marke Is Nothing OrElse SubType >= Marke.Length Then Return
        If MainType <> 11 Then Grafik.DrawLine(Hell, Links, Rechts)
        Using Pinsel As New SolidBrush(Marke(SubType))
            If MainType = 8 Or MainType = 10 Then
                Grafik.FillRectangle(Pinsel, Groesse / 4.0F, Groesse / 8.0F, Groesse / 2.0F, Groesse / 3.0F)
            Else
                Grafik.FillEllipse(Pinsel, Groesse / 4.0F, 0, Groesse / 2.0F, Groesse / 2.0F)
            End If
        End Using
    End Sub

    ' The picture of ZugDirSel: the locomotive across two halves, left half = Dir1, right = Dir2.
    Function LokBild(ByVal Lok As Lok) As Bitmap
        Dim Bild As New Bitmap(160, 48)
        Using Grafik As Graphics = Graphics.FromImage(Bild)
            Grafik.FillRectangle(Brushes.LightSteelBlue, 0, 0, 80, 48)
            Grafik.FillRectangle(Brushes.LightGreen, 80, 0, 80, 48)
            Grafik.FillRectangle(New SolidBrush(Color.FromArgb(Lok.ID * 70 Mod 256, 60, 200 - Lok.ID * 40 Mod 200)), 20, 14, 120, 20)
            Grafik.FillPolygon(Brushes.Black, New Point() {New Point(4, 24), New Point(14, 14), New Point(14, 34)})
            Grafik.FillPolygon(Brushes.Black, New Point() {New Point(156, 24), New Point(146, 14), New Point(146, 34)})
        End Using
        Return Bild
    End Function
#End Region

    Sub Serve(ByVal Verbindung As TcpClient)
        SyncLock Sperre
            Client = Verbindung
            Datenstrom = Verbindung.GetStream()
            Modus = ""
            RmkStart = 0
            RmkAnz = 0
            TasksOn = False
            SymBytes = Nothing
            Send("[Reply Connect " & ServerName & "]")
        End SyncLock
        Dim Dekoder As Decoder = Encoding.UTF8.GetDecoder()
        Dim ReadStream(8191) As Byte
        Dim Zeichen(8192) As Char
        Dim Nachricht As New StringBuilder
        Do
            Dim Gelesen As Integer
            Try
                Gelesen = Verbindung.GetStream().Read(ReadStream, 0, ReadStream.Length)
            Catch
                Gelesen = 0
            End Try
            If Gelesen <= 0 Then Exit Do
            Nachricht.Append(Zeichen, 0, Dekoder.GetChars(ReadStream, 0, Gelesen, Zeichen, 0))
            Do
                Dim MyMessage As String = Nachricht.ToString()
                Dim AktPos As Integer = MyMessage.IndexOf("["c)
                Dim Pos2 As Integer = -1
                If AktPos >= 0 Then Pos2 = MyMessage.IndexOf("]"c, AktPos)
                If Pos2 < 0 Then Exit Do
                Nachricht.Remove(0, Pos2 + 1)
                Dim Eintrag As String = MyMessage.Substring(AktPos, Pos2 - AktPos + 1)
                Log("<< " & Eintrag)
                SyncLock Sperre
                    Try
                        Handle(Eintrag)
                    Catch ex As Exception
                        Log("-- error: " & ex.Message)
                    End Try
                End SyncLock
            Loop
        Loop
        SyncLock Sperre
            Datenstrom = Nothing
            Client = Nothing
            Modus = ""
        End SyncLock
        Verbindung.Close()
        Log("-- client gone")
    End Sub

    Sub Main(ByVal args As String())
        Dim Port As Integer = 5555
        If args.Length > 0 Then Port = CInt(Val(args(0)))
        Layout()
        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Log("-- " & ServerName & " on 127.0.0.1:" & Port & "; type help")
        Dim Leser As New Thread(AddressOf Konsole)
        Leser.IsBackground = True
        Leser.Start()
        Rampe = New Timer(AddressOf Fahren, Nothing, 250, 250)
        Do
            Dim Verbindung As TcpClient = Listener.AcceptTcpClient()
            Log("-- client " & Verbindung.Client.RemoteEndPoint.ToString())
            Serve(Verbindung)
        Loop
    End Sub

End Module
