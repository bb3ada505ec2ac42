' Stands in for the CAD host program: it loads the add-in (FFedge.dll), connects it
' (OnConnection, OnConnectToEnvironment when an environment is first entered), opens, saves and
' closes CAD files (the stand-in library raises the application events), lists the add-in's
' command bar buttons, sends commands through the AddIn's connection point and disconnects the
' add-in at the end.
'
'   bin/Debug/SolidEdgeHost bin/Debug/SolidEdgeHost.exe [-addin <FFedge.dll>] [-version <n>]
'                                  [-templates <folder>] [-auto] [script]
'   (bin/Debug/SolidEdgeHost is a copy of the Mono runtime, so the host's process image lies beside
'   FFedge.dll and FastFinderCommons.dll, as the add-in expects; "mono SolidEdgeHost.exe" works too,
'   but then the add-in finds no FastFinderCommons.dll beside the process image.)
'   -addin defaults to FFedge.dll beside the host, -version to 110.0, -templates (template folder,
'   with materials.txt) to the host's folder.
'   script: open <file> | activate <file> | save | close | buttons | command <id> | inplace | quit
'   (command: only the command of a registered button; the licence is refused here, so the add-in
'   registers none and tries of its commands start behind that check, in the tests)
'   Without a script the commands are read from stdin, one a line. -auto closes each dialog the
'   add-in shows after printing its title (it stands in for the user at the screen).
Imports SolidEdgeFramework

Module Host
    Private App As SolidEdgeFramework.Application
    Private Aufsatz As AddIn
    Private AddInObjekt As Object
    Private ReadOnly Umgebungen As New HashSet(Of String)
    Private Umgebung As String = "Application"

    <STAThread>
    Sub Main(args As String())
        Dim optionen As New Dictionary(Of String, String)
        Dim skript As New List(Of String)
        For i = 0 To args.Length - 1
            If args(i) = "-auto" Then
                optionen("-auto") = ""
            ElseIf args(i).StartsWith("-") AndAlso i + 1 < args.Length Then
                optionen(args(i)) = args(i + 1) : i += 1
            Else
                skript.Add(args(i))
            End If
        Next
        Dim hier = AppDomain.CurrentDomain.BaseDirectory
        Dim pfad = If(optionen.ContainsKey("-addin"), optionen("-addin"), IO.Path.Combine(hier, "FFedge.dll"))
        App = New SolidEdgeFramework.Application(If(optionen.ContainsKey("-version"), optionen("-version"), "110.0"),
                              If(optionen.ContainsKey("-templates"), optionen("-templates"), hier))
        If optionen.ContainsKey("-auto") Then DialogeSchliessen()

        Aufsatz = New AddIn
        AddInObjekt = Activator.CreateInstance(Reflection.Assembly.LoadFrom(pfad).GetType("FFedge.Addin", True))
        Console.WriteLine("Add-in geladen: " & pfad)
        CType(AddInObjekt, ISolidEdgeAddIn).OnConnection(App, SeConnectMode.seConnectAtStartup, Aufsatz)
        Console.WriteLine("OnConnection: {0} Befehlsempfänger", Aufsatz.ConnectionPoint.Sinks.Count)

        If skript.Count > 0 Then
            Dim i = 0
            While i < skript.Count AndAlso Not App.HasQuit
                Dim befehl = skript(i)
                Dim mitArg = {"open", "activate", "command"}.Contains(befehl) AndAlso i + 1 < skript.Count
                Dim arg = If(mitArg, skript(i + 1), "")
                i += If(mitArg, 2, 1)
                Ausfuehren(befehl, arg)
            End While
        Else
            Dim zeile = Console.ReadLine()
            While zeile IsNot Nothing AndAlso Not App.HasQuit
                Dim teile = zeile.Trim().Split({" "c}, 2)
                If teile(0) <> "" Then Ausfuehren(teile(0), If(teile.Length > 1, teile(1).Trim(), ""))
                If Not App.HasQuit Then zeile = Console.ReadLine()
            End While
        End If

        If Not App.HasQuit Then App.Quit()
        CType(AddInObjekt, ISolidEdgeAddIn).OnDisconnection(SeDisconnectMode.seDisconnectAtQuit)
        Console.WriteLine("OnDisconnection")
    End Sub

    Private Sub Ausfuehren(befehl As String, arg As String)
        Console.WriteLine("> " & befehl & " " & arg)
        Try
            Select Case befehl
                Case "open" : App.Documents.Open(arg)
                Case "activate" : App.Activate(App.Documents.First(Function(d) d.FullName = IO.Path.GetFullPath(arg)))
                Case "save" : App.ActiveDocument.Save()
                Case "close" : App.ActiveDocument.Close(False)
                Case "inplace"
                    Dim teil = App.CreateInPlacePart()
                    Console.WriteLine(If(teil Is Nothing, "kein Teil angelegt", "Teil angelegt: " & teil.FullName))
                Case "buttons" : Schaltflaechen()
                Case "command" : Senden(CInt(arg))
                Case "quit" : App.Quit()
                Case Else : Console.WriteLine("unbekannter Befehl")
            End Select
        Catch ex As Exception
            Console.WriteLine("Fehler: " & ex.Message)
        End Try
        If App.ActiveEnvironment <> Umgebung AndAlso Not App.HasQuit Then
            Umgebung = App.ActiveEnvironment
            If Umgebung <> "Application" Then
                Console.WriteLine("OnConnectToEnvironment {0}", Umgebung)
                CallByName(AddInObjekt, "OnConnectToEnvironment", CallType.Method, UmgebungsID(Umgebung), App, Umgebungen.Add(Umgebung))
            End If
        End If
        Dim aktiv = App.ActiveDocument
        If aktiv IsNot Nothing Then Console.WriteLine("aktiv: {0} (Status {1}{2})", aktiv.FullName, CInt(aktiv.Status), If(aktiv.Dirty, ", geändert", ""))
    End Sub

    ''' <summary>The environment category of the add-in registration (see its RegisterFunction).</summary>
    Private Function UmgebungsID(umgebung As String) As String
        Select Case umgebung
            Case "Assembly" : Return "{26618395-09D6-11D1-BA07-080036230602}"
            Case "SheetMetal" : Return "{08244193-B78D-11D2-9216-00C04F79BE98}"
            Case "Draft" : Return "{26618396-09D6-11D1-BA07-080036230602}"
            Case "Weldment" : Return "{2C3C2A72-3A4A-471D-98B5-E3A8CFA4A2BF}"
            Case Else : Return "{26618394-09D6-11d1-BA07-080036230602}"
        End Select
    End Function

    ''' <summary>Asks the add-in for each button's state and text (OnCommandUpdateUI).</summary>
    Private Function Zustand(id As Integer, ByRef text As String) As Boolean
        Dim flags = 0, bild = 0
        text = If(Aufsatz.Commands.ContainsKey(id), Aufsatz.Commands(id)(0), CStr(id))
        For Each s In Aufsatz.ConnectionPoint.Sinks
            s.OnCommandUpdateUI(id, flags, text, bild)
        Next
        Return (flags And 1) <> 0
    End Function

    ''' <summary>The buttons of the active environment (without a document: each command once).</summary>
    Private Function Knoepfe() As List(Of CommandBarButton)
        If Umgebung = "Application" Then Return Aufsatz.Buttons.GroupBy(Function(b) b.CommandID).Select(Function(g) g.First()).ToList()
        Return Aufsatz.Buttons.Where(Function(b) b.EnvCatID = UmgebungsID(Umgebung)).ToList()
    End Function

    Private Sub Schaltflaechen()
        If Knoepfe().Count = 0 Then Console.WriteLine("keine Befehlsschaltflächen registriert")
        For Each b In Knoepfe()
            Dim text As String = Nothing
            Dim an = Zustand(b.CommandID, text)
            Console.WriteLine("{0,3} {1} [{2}] ({3})", b.CommandID, text, If(an, "aktiv", "inaktiv"), b.CommandBarName.Replace(vbLf, "/"))
        Next
    End Sub

    Private Sub Senden(id As Integer)
        Dim text As String = Nothing
        If Not Knoepfe().Any(Function(b) b.CommandID = id) Then
            Console.WriteLine("keine Schaltfläche für Befehl {0}", id)
        ElseIf Not Zustand(id, text) Then
            Console.WriteLine("Befehl {0} ({1}) ist inaktiv", id, text)
        Else
            For Each s In Aufsatz.ConnectionPoint.Sinks
                s.OnCommand(id)
            Next
        End If
    End Sub

    ''' <summary>-auto: a timer of the UI thread (it runs inside modal dialogs) closes each dialog after printing its title.</summary>
    Private Sub DialogeSchliessen()
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToList()
                                   Dim meldung = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                   Console.WriteLine("Dialog ""{0}"" geschlossen{1}", f.Text, If(meldung Is Nothing, "", ": " & CStr(meldung.GetValue(f)).Replace(vbCr, "").Replace(vbLf, " ")))
                                   f.Close()
                               Next
                           End Sub
        t.Start()
    End Sub
End Module
