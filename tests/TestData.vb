' The tests share the program's globals, its sybeVel.config and its window: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Files the tests make beside the program: sybeVel.config and an frdaten.mdb.
''' </summary>
Module TestData
    Public ReadOnly AppDir As String = ProgramFolder()
    Public ReadOnly ConfigFile As String = Path.Combine(AppDir, "sybeVel.config")

    ''' <summary>
    ''' xunit's AppDomain has the test folder as its base without the trailing separator that the
    ''' program's own domain has and GetAppPath's callers expect: it gets one here.
    ''' </summary>
    Private Function ProgramFolder() As String
        Dim setup As Object = GetType(AppDomain).GetProperty("SetupInformationNoCopy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(AppDomain.CurrentDomain)
        If Not setup.ApplicationBase.EndsWith("/") Then setup.ApplicationBase &= "/"
        Return setup.ApplicationBase
    End Function

    Public Sub WriteConfig(ParamArray lines() As String)
        File.WriteAllLines(ConfigFile, {"[Einstellungen]"}.Concat(lines))
    End Sub

    ''' <summary>
    ''' A new data folder with frdaten.mdb from src/schema.sql, connected through OpenConnection.
    ''' </summary>
    Public Function MakeAccessData() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "elnevan-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllBytes(Path.Combine(folder, "frdaten.mdb"), {})
        glbDatenanbindung = "Access-Datenbank"
        glbDatenpfad = folder
        glbDatabasePassword = ""
        OpenConnection()
        Sql(File.ReadAllText(Path.Combine(AppDir, "schema.sql"))).ExecuteNonQuery()
        Return folder
    End Function

    ''' <summary>
    ''' The tables of src/schema.sql, new, in the MariaDB database elnevan that .ci/mariadb makes,
    ''' connected through an ODBC connect string as the settings give it; returns that string.
    ''' </summary>
    Public Function MakeMariaData() As String
        glbDatenanbindung = "ODBC-Verbindung"
        glbDatenconnect = "ODBC;Database=elnevan;Server=127.0.0.1;UID=elnevan;PWD=elnevan;"
        OpenConnection()
        Sql("DROP TABLE IF EXISTS EMailsToSend, sysOptions").ExecuteNonQuery()
        Sql(File.ReadAllText(Path.Combine(AppDir, "schema.sql"))).ExecuteNonQuery()
        Return glbDatenconnect
    End Function

    Public Function Sql(text As String, ParamArray values() As Object) As Data.Common.DbCommand
        If dbConn.State <> Data.ConnectionState.Open Then dbConn.Open()
        Dim cmd As Data.Common.DbCommand = dbConn.CreateCommand()
        cmd.CommandText = text
        For Each value In values
            Dim p As Data.Common.DbParameter = cmd.CreateParameter()
            p.Value = value
            cmd.Parameters.Add(p)
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' A queued mail; sent is its SendeDatum or Nothing.
    ''' </summary>
    Public Sub AddMail(id As String, sent As Object)
        Sql("INSERT INTO EMailsToSend (emID, emTo, emFrom, emSubject, SendeDatumGeplant, SendeDatum, Status, Freigabe, ec, LetzterFehler) VALUES (?, 'to@example.org', 'from@example.org', ?, '2026-12-01 10:00:00', ?, ?, -1, 1, 'Fehler')",
                id, "Betreff " & id, If(sent, DBNull.Value), If(sent Is Nothing, 2, 0)).ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Runs action and gives each message box that it shows the answer (under Mono a message box
    ''' is a Form); returns their captions.
    ''' </summary>
    Public Function Answering(answer As DialogResult, action As Action) As List(Of String)
        Dim captions As New List(Of String)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                       If f.GetType().Name = "MessageBoxForm" Then captions.Add(f.Text) : f.DialogResult = answer
                                   Next
                               End Sub
            t.Start()
            action()
        End Using
        Return captions
    End Function

    Public Function ShowForm() As Form1
        Dim f As New Form1()
        f.Show()
        ' Nothing stops the program's status timer when its window goes, as the program ends then;
        ' a test's window stops it here.
        Dim timer As Timers.Timer = GetType(Form1).GetField("_Timer1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
        AddHandler f.Disposed, Sub() timer.Stop()
        Application.DoEvents()
        Return f
    End Function
End Module
