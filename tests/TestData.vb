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

    Public Function ShowForm() As Form1
        Dim f As New Form1()
        f.Show()
        Application.DoEvents()
        Return f
    End Function
End Module
