' Holds the shared database connection and the settings that build it. Connect reads an INI-style
' config file into the glb fields and then calls OpenConnection, which turns those fields into an
' OLE DB connection in dbConn, either an Access file or SQL Server through the SQLOleDB provider.
' GetOption and getTableOwner query through that shared dbConn, and getTableOwner closes it after
' reading the schema. The module also has small helpers for URL encoding, SQL quote escaping,
' key=value parsing and writing text files.
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Runtime.InteropServices

Module modDatabase
    'Connectionstring für aktuelle Datenbank
    Public glbDatenanbindung As String 'ODBC oder Access
    ''' <summary>
    ''' Encoded connection string, passed through DecryptODBC before its Server, Database, UID, PWD,
    ''' DSN and Trusted_Connection keys are read.
    ''' </summary>
    Public glbDatenconnect As String
    Public glbDatenpfad As String
    ''' <summary>
    ''' After OpenConnection this holds the OLE DB string that was built, not the raw config value.
    ''' </summary>
    Public glbConnectionString As String
    Public glbDatabasePassword As String
    Public glbConfigFile As String
    Public glbSystemmail As String
    Public Declare Function LockWindowUpdate Lib "user32.dll" (ByVal hWndLock As IntPtr) As Boolean
    ''' <summary>
    ''' The ANSI variant fills lpReturnedString in place and returns the number of characters
    ''' copied, which Connect uses to cut the buffer.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Public Const glbProvider = "Microsoft.ACE.OLEDB.12.0"
    'Globale Objekt-Variablen
    Public dbConn As DbConnection
    Public IsODBC As Boolean
    Public Function GetOption(sName As String) As Object
        Dim Result As String
        Try
            ' With no connection the result is an empty string, the same as for an unknown option.
            If dbConn Is Nothing Then Return ""
            Dim tableOwner As String
            Dim tableName As String = "sysOptions"

            tableOwner = getTableOwner(tableName)
            If tableOwner <> "" Then tableName = tableOwner & "." & tableName

            ' getTableOwner closes the connection it used, so it has to be reopened here before
            ' the command runs.
            If Not dbConn.State = ConnectionState.Open Then dbConn.Open()
            Dim cmd As New OleDbCommand("Select Wert FROM " & tableName & " WHERE Name = ?", dbConn)
            cmd.Parameters.AddWithValue("Name", sName)
            ' If no row matches, ExecuteScalar returns Nothing and ToString throws; the Catch then
            ' turns that into "".
            Result = cmd.ExecuteScalar.ToString
            Return Result
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function EscapeStrings(sIn As String) As String
        ' Doubles single quotes for use inside SQL literals, for example O'Neil becomes O''Neil.
        EscapeStrings = sIn.Replace("'", "''")
    End Function
    Public Function GetValueFromString(sIn As String, Key As String) As String
        ' Keys are matched case-insensitively on an upper-cased copy wrapped in ";", but the value
        ' is cut from the original sIn, so its case is kept. Since sOut has one leading extra
        ' character, sOut positions are one greater than sIn positions.
        Dim sOut As String = ";" & sIn.ToUpper & ";"
        Dim Index As Integer = sOut.IndexOf(";" & Key.ToUpper & "=")
        If Index >= 0 Then
            Dim Index2 As Integer = sOut.IndexOf(";", Index + 1)
            If Index2 >= 0 Then
                ' Trace of sIn "Server=abc;Database=x" with Key "Server": Index is 0 and Index2 is
                ' 11, so Substring(7, 3) gives "abc". A key that comes last still ends at the
                ' added trailing ";".
                sOut = sIn.Substring(Index + Key.Length + 1, Index2 - Index - Key.Length - 2)
            Else
                sOut = ""
            End If
        Else
            sOut = ""
        End If
        Return sOut
    End Function
    Public Sub OpenConnection()
        Dim Connect As String
        Dim Registry As Microsoft.Win32.RegistryKey
        Dim server As String, pwd As String, Uid As String
        Dim database As String, UseSSPI As Boolean = False

        server = "" : database = "" : pwd = "" : Uid = ""
        'glbDatenanbindung aus *.config-Datei wurde bereits ausgelesen
        If glbDatenanbindung.Contains("Access") Then 'Access
            ' Makes sure the path ends in "\" before the file name is appended.
            If Not glbDatenpfad.EndsWith("\") Then glbDatenpfad = glbDatenpfad & "\"

            ' If frdaten.mdb is missing, dbConn is not assigned here, so after Connect it stays
            ' Nothing.
            If Microsoft.VisualBasic.FileIO.FileSystem.FileExists(glbDatenpfad & "frdaten.mdb") Then
                glbConnectionString = "Provider=" & glbProvider & ";Data Source=" & glbDatenpfad & "frdaten.mdb"
                If glbDatabasePassword & "" <> "" Then glbConnectionString = glbConnectionString & ";Jet OLEDB:Database Password=" & glbDatabasePassword
                dbConn = New OleDb.OleDbConnection(glbConnectionString)
            End If
            IsODBC = False
        Else ' ODBC
            glbConnectionString = DecryptODBC(glbDatenconnect)

            server = GetValueFromString(glbConnectionString, "Server")
            Connect = GetValueFromString(glbConnectionString, "Trusted_Connection")
            If Connect <> "" Then UseSSPI = True
            database = GetValueFromString(glbConnectionString, "Database")
            pwd = GetValueFromString(glbConnectionString, "PWD")
            Uid = GetValueFromString(glbConnectionString, "UID")
            'falls DNS eingetragen war, bleibt der aus Registry eingelesene Wert (oder ""), aber der in der config-Datei hat Vorrang
            Connect = GetValueFromString(glbConnectionString, "DSN")
            If Connect <> "" Then

                Registry = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\" & Connect)
                ' Machine-wide DSNs are checked first, and the current user's DSNs only if none is
                ' found there.
                If Registry Is Nothing Then Registry = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\" & Connect)
                If Not Registry Is Nothing Then
                    If server = "" Then server = Registry.GetValue("Server", "")
                    Connect = Registry.GetValue("Trusted_Connection", "")
                    ' Integrated security is used if either the connection string or the DSN has a
                    ' non-empty Trusted_Connection.
                    If Not UseSSPI Then UseSSPI = (Connect <> "")
                    If pwd = "" Then pwd = Registry.GetValue("PWD")
                    If Uid = "" Then Uid = Registry.GetValue("UID")
                End If
            End If
            ' Example: "DSN=x;Database=db;UID=u" with registry Server "srv" gives
            ' "Provider=SQLOleDB;Data Source=srv;Initial Catalog=db;User Id=u;".
            Connect = "Provider=SQLOleDB;"
            If server <> "" Then Connect = Connect & "Data Source=" & server & ";"
            If UseSSPI Then Connect = Connect & "Integrated Security=SSPI;"
            If database <> "" Then Connect = Connect & "Initial Catalog=" & database & ";"
            If pwd <> "" Then Connect = Connect & "Password=" & pwd & ";"
            If Uid <> "" Then Connect = Connect & "User Id=" & Uid & ";"
            Try
                dbConn = New OleDb.OleDbConnection(Connect)
            Catch ex As Exception
                Dim LogConnect As String = Connect
                ' The password is masked before the string goes to the log.
                If pwd <> "" Then LogConnect = LogConnect.Replace("Password=" & pwd & ";", "Password=***;")
                LogError("Die Datenbank " & LogConnect & " konnte nicht geöffnet werden!" & vbCrLf & "Fehler: " & ex.Message)
            End Try
            glbConnectionString = Connect
            IsODBC = True
        End If

    End Sub

    Public Function URLEncode(StringToEncode As String, _
                              Optional UsePlusRatherThanHexForSpace As Boolean = False) As String

        Dim TempAns As String
        Dim CurChr As Integer

        CurChr = 1
        TempAns = ""

        ' Letters and digits are copied. A space becomes "+" or "%20", and every other character
        ' becomes "%" plus its upper-case hex code padded to two digits, for example "/" becomes
        ' "%2F" and a line feed becomes "%0A".
        Do Until CurChr - 1 = Len(StringToEncode)
            Select Case Asc(Mid(StringToEncode, CurChr, 1))
                Case 48 To 57, 65 To 90, 97 To 122
                    TempAns = TempAns & Mid(StringToEncode, CurChr, 1)
                Case 32
                    If UsePlusRatherThanHexForSpace = True Then
                        TempAns = TempAns & "+"
                    Else
                        TempAns = TempAns & "%" & Hex(32)
                    End If
                Case Else
                    TempAns = TempAns & "%" & Hex(Asc(Mid(StringToEncode, CurChr, 1))).PadLeft(2, "0"c)
            End Select

            CurChr = CurChr + 1
        Loop

        URLEncode = TempAns

    End Function
    Public Function URLDecode(StringToDecode As String) As String
        Dim TempAns As String
        Dim CurChr As Integer

        CurChr = 1
        TempAns = ""

        Do Until CurChr - 1 >= Len(StringToDecode)
            Select Case Mid(StringToDecode, CurChr, 1)
                Case "+"
                    TempAns = TempAns & " "
                Case "%"
                    ' "%41" adds "A" and then skips the two hex digits, so the loop continues
                    ' after them.
                    TempAns = TempAns & Chr(Val("&h" & Mid(StringToDecode, CurChr + 1, 2)))
                    CurChr = CurChr + 2
                Case Else
                    TempAns = TempAns & Mid(StringToDecode, CurChr, 1)
            End Select

            CurChr = CurChr + 1
        Loop

        URLDecode = TempAns

    End Function
    ''' <summary>
    ''' Returns the owner (schema) of the named table, or "" if no row in the schema list matches.
    ''' </summary>
    Function getTableOwner(ByVal tblName As String)
        'Ermittelt einen Tabellen-Owner (wird für die Abfrage der Systemtabelle gebraucht)
        'der Tabellen-Owner ist normalerweise "dbo", wird aber von Access nicht richtig zurück gegeben ("Admin")
        'Aus diesem Grund fragen wir die Tabelle nach dem Owner (funktioniert mit Access 2000 und besser)
        getTableOwner = ""

        Dim schema As DataTable
        Dim j As Integer
        If Not dbConn.State = ConnectionState.Open Then dbConn.Open()
        schema = dbConn.GetSchema("Tables")

        For j = 0 To schema.Rows.Count - 1
            ' In the OLE DB "Tables" schema, column 2 is the table name and column 1 is its
            ' schema.
            If schema.Rows(j)(2) = tblName Then
                getTableOwner = schema.Rows(j)(1).ToString
                Exit For
            End If
        Next j

        dbConn.Close()
    End Function
    ''' <summary>
    ''' If fAppend is True the text is appended, otherwise the file is overwritten.
    ''' </summary>
    Sub WriteToFile(ByVal FileName As String, ByVal Inhalt As String, ByVal fAppend As Boolean)
        Dim file As System.IO.TextWriter = New System.IO.StreamWriter(FileName, fAppend)
        'Write out the content 
        file.Write(Inhalt)
        file.Close()
    End Sub
    Sub Connect()
        Dim AppPath, res
        ' Cleared first, so callers can test dbConn Is Nothing to see whether any step failed.
        dbConn = Nothing
        AppPath = Application.ExecutablePath
        AppPath = AppPath.Substring(0, AppPath.LastIndexOf(IO.Path.DirectorySeparatorChar))


        ' A frMailSvc.config next to the executable takes precedence. Otherwise an already set
        ' glbConfigFile is used, and if that is empty, frprog.mdb.config is used.
        If Microsoft.VisualBasic.FileIO.FileSystem.FileExists(AppPath & "\frMailSvc.config") Then glbConfigFile = AppPath & "\frMailSvc.config"

        If glbConfigFile = "" Then
            AppPath = AppPath & "\frprog.mdb.config"
        Else
            AppPath = glbConfigFile
        End If

        If Microsoft.VisualBasic.FileIO.FileSystem.FileExists(AppPath) Then

            ' Values are read into a 160-character buffer, so longer values are cut off. Keys that
            ' are missing leave their global unchanged.
            Dim sBuffer As String = Space(160)
            res = GetPrivateProfileString("Einstellungen", "Datenanbindung", "", sBuffer, Len(sBuffer), AppPath)
            If res > 0 Then
                glbDatenanbindung = sBuffer.Substring(0, res)
            End If

            res = GetPrivateProfileString("Einstellungen", "Datenconnect", "", sBuffer, Len(sBuffer), AppPath)
            If res > 0 Then
                glbDatenconnect = sBuffer.Substring(0, res)
            End If

            res = GetPrivateProfileString("Einstellungen", "Datenpfad", "", sBuffer, Len(sBuffer), AppPath)
            If res > 0 Then
                glbDatenpfad = sBuffer.Substring(0, res)
            End If

            res = GetPrivateProfileString("Einstellungen", "Database Password", "", sBuffer, Len(sBuffer), AppPath)
            If res > 0 Then
                glbDatabasePassword = sBuffer.Substring(0, res)
            End If
            ' The stored password is decrypted before OpenConnection appends it to the Access
            ' connection string.
            glbDatabasePassword = AES_Decrypt(glbDatabasePassword, "<CONFIG_PASSPHRASE>")

            OpenConnection()

            If dbConn Is Nothing Then
                MsgBox("Datenbankverbindung nicht möglich!", MsgBoxStyle.Information, "Fehler beim Verbinden der Datenbank!")
                Exit Sub
            End If

            Try
                ' Creating the connection object does not open it. An open failure is shown to the
                ' user and clears dbConn again.
                dbConn.Open()
            Catch ex As Exception
                MsgBox(ex.Message)
                dbConn = Nothing
            End Try

        End If

    End Sub

End Module
