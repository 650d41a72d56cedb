' Queues outgoing emails as rows of a database table and later sends the rows that are due over
' SMTP, either through a configured relay or directly to each recipient's MX host. SendAllMails
' drives a run. It loads settings through LoadConfig into the module-level glb fields and probes
' the relay when needed. It then reads the due rows, builds each MailMessage with
' CreateMailMessageFromDatabase and hands it to SendMail, SendMailSplit or SendMailDirect. The
' split and direct paths record each delivered address in the row's DeliveredTo column, so a retry
' skips those addresses. Failures go through LogError into glbLasterror, which SendAllMails checks
' after each row to choose between marking the row sent and scheduling a retry.
Imports System.Net
Imports System.Net.Mail
Imports mshtml
Imports System.Drawing.Drawing2D

Module modSendMail
    ''' <summary>
    ''' Relay host, port, SSL flag and login, filled by LoadConfig and used by SendTest and
    ''' SendAllMails when direct sending is off.
    ''' </summary>
    Public glbServer As String
    Public glbPort As Long
    Public glbUseSSL As Boolean
    Public glbPWD As String
    Public glbUsername As String
    ''' <summary>
    ''' Collects every LogError message for the current row, separated by semicolons. SendAllMails
    ''' clears it for each row and treats any content as a failed attempt.
    ''' </summary>
    Public glbLasterror As String
    ''' <summary>
    ''' When True, mail goes to each recipient's MX host on port 25 instead of glbServer, and
    ''' SendAllMails skips the relay check.
    ''' </summary>
    Public glbSendDirect As Boolean
    ''' <summary>
    ''' Held as a String but compared as a number. A positive value is the largest number of
    ''' recipients per sent message. LoadConfig stores the Val of the config text here.
    ''' </summary>
    Public glbSplitRecipients As String
    Public glbSaveToEML As Boolean
    ''' <summary>
    ''' Folder for .eml copies. SendAllMails replaces it from database options and makes sure it
    ''' ends with a backslash.
    ''' </summary>
    Public glbEmailpfad As String
    Public glbInterval As Long
    Private Const MAIL_MAX_ERRORS As Integer = 4 ' Maximale Anzahl von Mailsendeversuchen, bis der Datensatz als Abgewiesen markiert wird. (2^4=16 Stunden)

    ''' <summary>
    ''' Relies on the MailAddress constructor throwing for a malformed or empty string. Any
    ''' exception yields False, so the empty entries left by splitting a list are rejected.
    ''' </summary>
    Function IsValidEmailFormat(ByVal s As String) As Boolean
        Try
            Dim mm As New System.Net.Mail.MailAddress(s)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Produces an .eml file by letting SmtpClient write the message into a fresh pickup folder and
    ''' then copying that file to Filename. Any exception ends the method silently, so callers
    ''' cannot tell whether Filename was written.
    ''' </summary>
    Sub SaveMail(ByVal m As MailMessage, ByVal Filename As String)
        Try
            Dim smtp As New SmtpClient()
            smtp.Credentials = CredentialCache.DefaultNetworkCredentials
            ' A temporary pickup directory for emails
            Dim tempPath As String = IO.Path.GetTempPath
            Dim dirGuid As Guid = Guid.NewGuid
            ' A new GUID-named folder ensures that the Dir below finds exactly the one .eml file
            ' that SmtpClient wrote under a generated name.
            MkDir(tempPath & dirGuid.ToString)
            smtp.PickupDirectoryLocation = tempPath & dirGuid.ToString
            smtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
            ' Write the email in .eml format into the pickupdirectory
            smtp.Send(m)
            ' Rename file in emails-directory and get its handle as parameter
            Dim ss As String
            ss = Dir(tempPath & dirGuid.ToString & "\*.eml")
            FileCopy(tempPath & dirGuid.ToString & "\" & ss, Filename)
            ' The temporary file must be deleted first because RmDir only removes an empty folder.
            Kill(tempPath & dirGuid.ToString & "\" & ss)
            ' Remove temporary pickupdirectory
            RmDir(tempPath & dirGuid.ToString)
        Catch ex As Exception
        End Try
    End Sub

    ' Vorbereitung für SQL-String
    Function tTN(ByVal s As String)
        'Zeichenkette zur Weitergabe an SQL aufbereiten
        If s = "" Then
            ' An empty string becomes the unquoted keyword, so the column is stored as NULL rather
            ' than as empty text. Nothing also compares equal to "" in VB, so it gives Null as
            ' well.
            tTN = "Null"
        Else
            ' Doubling each quote keeps the value inside one SQL literal, e.g. O'Neil becomes
            ' 'O''Neil'.
            tTN = "'" & s.Replace("'", "''") & "'"
        End If
    End Function

    ''' <summary>
    ''' Returns def when s is DBNull, otherwise s converted to String. If that conversion throws,
    ''' def is returned instead.
    ''' </summary>
    Function tNZ(ByVal s As Object, ByVal def As Object) As String
        Try
            tNZ = def
            If Not TypeOf (s) Is DBNull Then
                tNZ = s
            End If
        Catch ex As Exception
            tNZ = def
        End Try
    End Function

    ''' <summary>
    ''' Queues a message as a new EMailsToSend row with Status 2, which is the status SendAllMails
    ''' selects. Text fields go through tTN, so empty ones become NULL, and only emID is bound as a
    ''' parameter. With the default planned date in 2000 the row is due at once, and the default
    ''' Freigabe of -1 matches the release filter in SendAllMails. The method returns silently when
    ''' there is no connection object or the connection cannot be opened.
    ''' </summary>
    Sub InsertMailIntoDatabase(ByVal emTo As String, ByVal emSubject As String, ByVal emBody As String, ByVal emHTMLBody As String, ByVal emFrom As String, Optional ByVal emAttachments As String = "", Optional ByVal emPrioritaet As Long = 5, Optional ByVal emCC As String = "", Optional ByVal emBCC As String = "", Optional ByVal SendeDatumGeplant As Date = #1/1/2000#, Optional ByVal Code As String = "", Optional ByVal Name As String = "", Optional ByVal AdressenName As String = "", Optional ByVal Freigabe As Integer = -1, Optional ByVal emID As String = "")
        If dbConn Is Nothing Then Exit Sub
        ' A non-empty owner is put in front of the table name, giving owner.EMailsToSend.
        ' SendAllMails resolves the table name the same way.
        Dim tableOwner = getTableOwner("EMailsToSend")
        If tableOwner <> "" Then
            tableOwner = tableOwner & ".EMailsToSend"
        Else
            tableOwner = "EMailsToSend"
        End If
        If dbConn.State <> ConnectionState.Open Then dbConn.Open()
        If dbConn.State <> ConnectionState.Open Then Exit Sub
        ' A fresh GUID is used when the caller gives no id. The same value later keys the
        ' DeliveredTo and status updates.
        If emID = "" Then emID = Guid.NewGuid.ToString
        ' The date is written as text in yyyy-MM-dd HH:mm:ss form, and the literal 2 is the Status
        ' that SendAllMails picks up. Priority and Freigabe are numbers and are inserted without
        ' quotes.
        Dim s As String = "INSERT INTO " & tableOwner & "(emID,emTo,emSubject,emBody,emHTMLBody,emAttachments,emPrioritaet,emCC,emBCC,emFrom,SendeDatumGeplant,Status,Code,Name,AdressenName,Freigabe) VALUES (" & "?," & tTN(emTo) & "," & tTN(emSubject) & "," & tTN(emBody) & "," & tTN(emHTMLBody) & "," & tTN(emAttachments) & "," & emPrioritaet & "," & tTN(emCC) & "," & tTN(emBCC) & "," & tTN(emFrom) & ",'" & SendeDatumGeplant.ToString("yyyy-MM-dd HH:mm:ss") & "',2," & tTN(Code) & "," & tTN(Name) & "," & tTN(AdressenName) & "," & Freigabe & ")"
        Dim cmd As New OleDb.OleDbCommand
        cmd.CommandText = s
        cmd.Connection = dbConn
        ' The single placeholder at the start of VALUES binds to emID, because OleDb matches
        ' placeholders by position.
        cmd.Parameters.AddWithValue("?", emID)
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Polls every 100 ms for up to about 10 seconds until the server has sent data, then compares
    ''' the first three characters of the reply with expectedCode. For example, a reply starting
    ''' with 220 checked against 220 gives True. No data within the wait gives False.
    ''' </summary>
    Function CheckResponse(ByVal s As Net.Sockets.Socket, ByVal expectedCode As Integer)
        Dim timestamp As Date = Date.Now
        While s.Available = 0 And (Date.Now - timestamp).TotalSeconds < 10
            Threading.Thread.Sleep(100)
        End While
        If (s.Available = 0) Then
            Return False
        End If
        ' The buffer holds 1025 bytes, and only the bytes available at this moment are read, so a
        ' reply that arrives in pieces is judged by its first part.
        Dim _data(1024) As Byte
        s.Receive(_data, 0, s.Available, Net.Sockets.SocketFlags.None)
        Dim _result As String = System.Text.Encoding.ASCII.GetString(_data)
        ' A reply whose first three characters are not digits makes Convert.ToInt32 throw to the
        ' caller. TestMailserver catches that.
        Dim _code As Integer = Convert.ToInt32(_result.Substring(0, 3))
        If (_code = expectedCode) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sends the string as ASCII bytes in one Send call. Characters outside ASCII are encoded as
    ''' question marks.
    ''' </summary>
    Sub SendData(ByVal s As Net.Sockets.Socket, ByVal data As String)
        Dim _d() As Byte = System.Text.Encoding.ASCII.GetBytes(data)
        s.Send(_d, 0, _d.Length, Net.Sockets.SocketFlags.None)
    End Sub

    ' Testet ob die Verbindung zum Emailserver verfügbar ist
    Function TestMailserver(ByVal smtpServeraddress As String, ByVal port As Integer)
        ' Resolves the host, connects over TCP and treats a 220 greeting within the wait as
        ' "available". Any DNS or socket error returns False.
        Try
            Dim _IPHost As Net.IPHostEntry = Net.Dns.GetHostEntry(smtpServeraddress)
            ' Only the first resolved address is tried, so a host whose first address is
            ' unreachable counts as down.
            Dim _IPEndPoint As New Net.IPEndPoint(_IPHost.AddressList(0), port)
            ' Using closes the socket on both return paths.
            Using _Socket As New Net.Sockets.Socket(_IPEndPoint.AddressFamily, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
                _Socket.Connect(_IPEndPoint)
                If Not CheckResponse(_Socket, 220) Then
                    Return False
                End If
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Prüft ob die Domain vorhanden ist
    Function CheckDomain(ByVal hostname As String)
        ' True when DNS returns at least one address for hostname. Lookup errors also give False.
        Try
            Dim _IPHost As Net.IPHostEntry = Net.Dns.GetHostEntry(hostname)
            If _IPHost.AddressList.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function


    Function GetMailserver(ByVal dom As String)
        ' Accepts either a bare domain or a full address. Returns element 0 of what
        ' DnsMx.GetMXRecords lists, or an empty string when the list is empty or the lookup
        ' throws.
        Try
            ' Domain ermitteln
            Dim MXHosts As String()
            If dom.Contains("@") Then dom = dom.Substring(dom.IndexOf("@") + 1)
            MXHosts = DnsMx.GetMXRecords(dom)
            If MXHosts.Length > 0 Then
                Return MXHosts(0)
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Sends a fixed test message from sFrom to sTo with the current global settings and reports
    ''' the outcome in a message box. With direct sending on, the MX host of sTo on port 25 is used
    ''' instead of glbServer. When glbSaveToEML is set, a copy is saved as testmail.eml in
    ''' glbEmailpfad.
    ''' </summary>
    Sub SendTest(ByVal sFrom As String, ByVal sTo As String)
        Try
            Dim smtp As New SmtpClient
            Dim m As New MailMessage

            ' Explicit credentials are used only when username and password are both set and
            ' direct sending is off.
            If glbUsername <> "" And glbPWD <> "" And Not glbSendDirect Then
                smtp.UseDefaultCredentials = False
                ' ServicePointManager.SecurityProtocol is process-wide, so this setting also
                ' applies to every later connection, not only to this client.
                ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                smtp.Credentials = New NetworkCredential(glbUsername, glbPWD)
            Else
                smtp.Credentials = CredentialCache.DefaultNetworkCredentials
            End If

            smtp.Port = glbPort
            smtp.Timeout = 30000
            smtp.EnableSsl = glbUseSSL
            smtp.Host = glbServer

            m.From = New System.Net.Mail.MailAddress(sFrom)
            m.ReplyToList.Add(m.From)

            m.To.Add(sTo)
            m.Subject = ("Test Mail")
            Dim s As String = "Dies ist eine Testmail vom SolvaTor Mailer." & vbCrLf & vbCrLf & "Sie können mit der derzeitigen Konfiguration E-Mails versenden."
            m.Body = s

            ' Wenn direktversand aktiviert ist, den Mailserver jedes Empfängers suchen...
            If glbSendDirect Then
                Dim smtpServer = GetMailserver(sTo)
                If smtpServer <> "" Then
                    smtp.Host = smtpServer
                    smtp.Port = 25
                    smtp.Timeout = 5000
                    ' Direct delivery drops the relay login and uses the default network
                    ' credentials.
                    smtp.Credentials = CredentialCache.DefaultNetworkCredentials
                    smtp.Send(m)
                Else
                    ' The exception is caught below and its message is shown in the error box.
                    Throw New Exception("Mx Server not found.")
                End If
            Else
                smtp.Send(m)
            End If

            If glbSaveToEML Then
                Dim d As String = glbEmailpfad
                If Not d.EndsWith("\") Then d &= "\"
                ' An existing copy is deleted first so that the new file takes its place.
                If Dir(d & "testmail.eml") <> "" Then Kill(d & "testmail.eml")
                SaveMail(m, d & "testmail.eml")
            End If
            MsgBox("Eine Testemail wurde an '" & sTo & "' gesendet.")
        Catch ex As Exception
            MsgBox("Die Testemail konnte nicht gesendet werden." & vbCrLf & "Fehler: " & ex.Message, MsgBoxStyle.Critical, "Hinweis")
        End Try
    End Sub

    ' Alle eingebetteten Bilder in einen temporären Pfad auslagern und in ein neues html Objekt kopieren. Der Rückgabewert ist der InnerHtml String
    Function HTMLEmbedImages(ByVal w As WebBrowser) As String
        Dim wb As New WebBrowser
        wb.Navigate("")
        wb.Document.Write(w.DocumentText)
        Dim tempPath As String = IO.Path.GetTempPath
        For Each element As HtmlElement In wb.Document.Images
            Dim imageElement As mshtml.HTMLImg
            imageElement = element.DomElement
            If imageElement.src.StartsWith("file://") Then
                Dim fullpath As String = imageElement.src.Substring(8)
                Dim fi As New IO.FileInfo(fullpath)
                ' Files with the same name from different folders map to the same temp path, and
                ' the later one overwrites the earlier one.
                Dim newPath As String = tempPath & fi.Name
                ResizeImage(fullpath, newPath, New Drawing.Size(imageElement.width, imageElement.height))
                imageElement.src = newPath
            End If
            ' The parent's inner HTML is replaced by the image's markup alone, so other content
            ' inside that parent is dropped.
            element.Parent.InnerHtml = imageElement.outerHTML
        Next
        Return wb.Document.Body.InnerHtml
    End Function


    ''' <summary>
    ''' Works like HTMLEmbedImages, but each resized local image is read back and inlined as a
    ''' base64 data URI. The returned body HTML therefore no longer refers to local image files.
    ''' </summary>
    Function HTMLResizeImages(ByVal w As WebBrowser) As String
        Dim wb As New WebBrowser
        wb.Navigate("")
        wb.Document.Write(w.DocumentText)
        For Each element As HtmlElement In wb.Document.Images
            Dim imageElement As mshtml.HTMLImg
            imageElement = element.DomElement
            If imageElement.src.StartsWith("file://") Then
                Dim fullpath As String = imageElement.src.Substring(8)
                ' InStrRev is 1-based, so Substring of its result starts just after the last dot.
                ' For example, C:/a/pic.png gives png, which becomes the image subtype of the data
                ' URI.
                Dim ext As String = fullpath.Substring(InStrRev(fullpath, "."))
                Dim str64 As String = ""
                Dim fi As New IO.FileInfo(fullpath)
                Dim newPath As String = IO.Path.GetTempPath & fi.Name
                ResizeImage(fullpath, newPath, New Drawing.Size(imageElement.width, imageElement.height))

                ' Einbetten der größenveränderten Bilddatei
                Dim finfo As New IO.FileInfo(newPath)
                Dim srmfil As IO.FileStream = finfo.OpenRead()
                Dim len As Long = srmfil.Length()
                ' read the file in and convert to 64 bit encoded string
                If len > 0 Then
                    ' An upper bound of len - 1 gives exactly len bytes.
                    Dim byarrtrans(len - 1) As Byte
                    srmfil.Read(byarrtrans, 0, len)
                    srmfil.Close()
                    ' InsertLineBreaks wraps the base64 text every 76 characters.
                    str64 = Convert.ToBase64String(byarrtrans, Base64FormattingOptions.InsertLineBreaks)
                End If
                ' send to page
                If str64 <> "" Then
                    ' The result has the form data:image/png;base64, followed by the encoded
                    ' bytes. The file name goes into alt.
                    imageElement.src = "data:image/" & ext & ";base64," & str64
                    imageElement.alt = fi.Name
                End If
            End If
            element.Parent.InnerHtml = imageElement.outerHTML
        Next
        Return wb.Document.Body.InnerHtml
    End Function

    Public Enum AuthTypes
        AuthNone
        AuthPlain
        AuthLogin
        AuthAuto
    End Enum

    Structure MailRecipient
        Dim Address As String
        Dim RecipientType As String
    End Structure

    ''' <summary>
    ''' Sends m in passes through SendMail, each pass with at most glbSplitRecipients addresses not
    ''' yet listed in the row's DeliveredTo column. After each successful pass the longer list is
    ''' written back, so a retry of the row resumes with the recipients not yet reached. For
    ''' example, with a limit of 2 and five new addresses, the passes send 2, 2 and 1, and a fourth
    ''' empty pass ends the loop. m's recipient lists are overwritten by each batch.
    ''' </summary>
    Function SendMailSplit(ByVal m As MailMessage, ByVal MailServer As String, Optional ByVal MailPort As Integer = 25, Optional ByVal EnableSSL As Boolean = True, Optional ByVal AuthUsername As String = Nothing, Optional ByVal AuthPassword As String = Nothing, Optional ByVal tbl As String = "", Optional ByVal emID As String = "") As Boolean
        Dim AddedRecipients As Integer = 1
        Dim RecipientCounter As Integer = 0
        Dim recAddr As String
        Dim recType As String
        Dim cAddr As String
        Dim DeliveredTo As String = ""

        Try
            Dim cmd As OleDb.OleDbCommand
            ' tbl is inserted as text, while emID is bound as a parameter.
            Dim s As String = "SELECT DeliveredTo FROM " & tbl & " WHERE emID=?"
            cmd = New OleDb.OleDbCommand(s, dbConn)
            cmd.Parameters.AddWithValue("?", emID)
            ' Appending "" turns a NULL column (DBNull) into an empty string.
            DeliveredTo = cmd.ExecuteScalar() & ""
        Catch ex As Exception
            LogError("SendMailSplit: kein Datenbankzugriff")
            Return False
        End Try

        ' The leading comma lets each Replace tag every address, the first one included. Example:
        ' "a@x, b@y" becomes ",TO:a@x,TO: b@y", which splits into "", "TO:a@x" and "TO: b@y". An
        ' empty list gives "TO:" with an empty address, which the loop below skips.
        Dim toAddr As String = "," & m.[To].ToString
        Dim ccAddr As String = "," & m.CC.ToString
        Dim bccAddr As String = "," & m.Bcc.ToString
        toAddr = toAddr.Replace(",", ",TO:")
        ccAddr = ccAddr.Replace(",", ",CC:")
        bccAddr = bccAddr.Replace(",", ",BCC:")
        Dim allRecipients As String() = (toAddr & ccAddr & bccAddr).Split(",")

        Do
            ' Clearing all three lists makes each pass send only the batch collected below.
            m.[To].Clear()
            m.CC.Clear()
            m.Bcc.Clear()
            AddedRecipients = 0
            ' glbSplitRecipients is a String compared as a number. Each pass adds addresses until
            ' that many are added or the list runs out. AddedRecipients counts only this pass.
            Do While RecipientCounter <= allRecipients.GetUpperBound(0) And AddedRecipients < glbSplitRecipients
                cAddr = allRecipients(RecipientCounter)
                If cAddr <> "" Then
                    ' Splitting on the colon gives tag and address. "TO: b@y" gives TO and " b@y",
                    ' keeping the leading space that the comma list carried.
                    recType = cAddr.Split(":")(0)
                    recAddr = cAddr.Split(":")(1)
                    ' wenn bereits mal versendet, hier ignorieren
                    If recAddr <> "" And Not DeliveredTo.Contains(recAddr & ";") Then
                        ' An address is added to DeliveredTo when it joins the batch, before
                        ' sending. Only a successful pass writes that list to the database; a
                        ' failed pass returns without writing it.
                        If recType = "TO" Then m.[To].Add(New MailAddress(recAddr)) : DeliveredTo &= recAddr & ";" : AddedRecipients += 1
                        If recType = "CC" Then m.CC.Add(New MailAddress(recAddr)) : DeliveredTo &= recAddr & ";" : AddedRecipients += 1
                        If recType = "BCC" Then m.Bcc.Add(New MailAddress(recAddr)) : DeliveredTo &= recAddr & ";" : AddedRecipients += 1
                    End If
                End If
                RecipientCounter += 1
            Loop
            ' A pass that finds no new address sends nothing and ends the loop.
            If AddedRecipients > 0 Then
                Dim res As Boolean = SendMail(m, MailServer, MailPort, EnableSSL, AuthUsername, AuthPassword)
                ' Empfänger mit vorhandenem enw in die datenbank schreiben
                If res = True Then
                    Try
                        Dim cmd As OleDb.OleDbCommand
                        Dim s As String = "UPDATE " & tbl & " SET DeliveredTo=? WHERE emID=?"
                        cmd = New OleDb.OleDbCommand(s, dbConn)
                        cmd.Parameters.AddWithValue("?", DeliveredTo)
                        cmd.Parameters.AddWithValue("?", emID)
                        cmd.ExecuteNonQuery()
                    Catch ex As Exception
                        LogError("SendMailSplit: Fehler beim Schreiben in Datenbank")
                        Return False
                    End Try
                Else
                    Return False
                End If
            End If
        Loop While AddedRecipients <> 0
        ' Reached after a pass with no new recipients, including the case where all of them were
        ' already in DeliveredTo.
        Return True
    End Function

    ''' <summary>
    ''' Sends m over SMTP with a 10-second timeout and returns True on success. Any exception is
    ''' logged through LogError, which also flags the row as failed in SendAllMails, and False is
    ''' returned.
    ''' </summary>
    Function SendMail(ByVal m As MailMessage, ByVal MailServer As String, Optional ByVal MailPort As Integer = 25, Optional ByVal EnableSSL As Boolean = True, Optional ByVal AuthUsername As String = Nothing, Optional ByVal AuthPassword As String = Nothing) As Boolean

        Try
            Dim mSmtp As SmtpClient = New SmtpClient()
            mSmtp.DeliveryMethod = SmtpDeliveryMethod.Network
            mSmtp.Host = MailServer
            mSmtp.Port = MailPort
            mSmtp.Timeout = 10000
            mSmtp.EnableSsl = EnableSSL
            ' Username and password are optional
            If AuthPassword IsNot Nothing And AuthUsername IsNot Nothing Then
                ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                Dim SmtpUserInfo As New NetworkCredential(AuthUsername, AuthPassword)
                mSmtp.Credentials = SmtpUserInfo
            Else
                mSmtp.Credentials = CredentialCache.DefaultNetworkCredentials
            End If
            ' Send the Email 
            mSmtp.Send(m)
            Return True
        Catch ex As Exception
            LogError("SendMail: " & ex.Message)
            Return False
        End Try
    End Function

    ' Sendet eine Mail an eine einzelne Adresse. Sukzessiv wird für jede Adresse ein MX Record abgerufen und direkt an einen SMTP Server versendet
    Function SendMailDirect(ByVal m As MailMessage, ByVal tbl As String, ByVal emID As String) As Boolean
        ' Starts as True and turns False when any recipient fails, while the loop goes on with the
        ' remaining addresses.
        SendMailDirect = True
        Dim MailServer As String
        Dim DeliveredTo As String
        ' Versandstatus aufbewahren
        Try
            Dim cmd As OleDb.OleDbCommand
            Dim s As String = "SELECT DeliveredTo FROM " & tbl & " WHERE emID=?"
            cmd = New OleDb.OleDbCommand(s, dbConn)
            cmd.Parameters.AddWithValue("?", emID)
            ' Vorhandene Empfänger-Adressen einsammeln
            DeliveredTo = cmd.ExecuteScalar() & ""
        Catch ex As Exception
            LogError("SendMailDirect: kein Datenbankzugriff")
            Return False
        End Try

        Try
            Dim smtpclient As SmtpClient = New SmtpClient()
            smtpclient.DeliveryMethod = SmtpDeliveryMethod.Network

            ' Bcc, Cc und To einsammeln
            Dim allRecipients As String = m.Bcc.ToString & ", " & m.CC.ToString & ", " & m.[To].ToString
            ' und Addressen extrahieren
            Dim tokens = allRecipients.Split(",")
            ' Bcc und Cc leeren
            m.CC.Clear()
            ' Only To is refilled for each recipient, so every send carries a single To address.
            ' Cc and Bcc addresses receive the message as To recipients.
            m.Bcc.Clear()
            ' für jede Empfängeradresse:
            For Each recipient As String In tokens
                ' To nach jedem Turn leeren
                m.[To].Clear()
                ' Tokens keep the space after each comma, which Trim removes. Empty lists leave
                ' empty tokens that are skipped.
                recipient = Trim(recipient)
                ' wenn bereits mal versendet, hier ignorieren
                If recipient <> "" And Not DeliveredTo.Contains(recipient & ";") Then
                    ' Empfänger leeren und die aktuelle Adresse übergeben
                    m.[To].Add(New System.Net.Mail.MailAddress(recipient))
                    ' MX Server abrufen
                    MailServer = GetMailserver(recipient)
                    ' Each address gets its own MX lookup, even when several share a domain.
                    If MailServer <> "" Then
                        smtpclient.Host = MailServer
                        smtpclient.Port = 25
                        smtpclient.Timeout = 5000
                        smtpclient.Credentials = CredentialCache.DefaultNetworkCredentials
                        Try
                            ' DeliveredTo is extended and stored right after each successful send.
                            ' A later retry of the row then skips this address even if another
                            ' recipient fails.
                            smtpclient.Send(m)
                            ' Empfänger mit vorhandenem enw in die datenbank schreiben
                            DeliveredTo &= recipient & ";"
                            Dim cmd As OleDb.OleDbCommand
                            Dim s As String = "UPDATE " & tbl & " SET DeliveredTo=? WHERE emID=?"
                            cmd = New OleDb.OleDbCommand(s, dbConn)
                            cmd.Parameters.AddWithValue("?", DeliveredTo)
                            cmd.Parameters.AddWithValue("?", emID)
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            ' A failed send or database update is logged, and the loop continues
                            ' with the next address.
                            LogError("SendMailDirect (" & recipient & "): " & ex.Message)
                            SendMailDirect = False
                        End Try
                    Else
                        LogError("SendMailDirect(" & recipient & "): Mx Server  not found.")
                        SendMailDirect = False
                    End If
                End If
            Next
        Catch ex As Exception
            ' Reached for errors outside the per-recipient Try, such as an address that the
            ' MailAddress constructor rejects. Such an error stops the remaining recipients.
            LogError("SendMailDirect: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws the image into a new bitmap of the target size with bicubic interpolation and saves it
    ''' in the source file's format. With preserveAspectRatio, the smaller scale factor is applied
    ''' to both sides. For example, a 400x200 image aimed at 100x100 gives factors 0.25 and 0.5, so
    ''' the result is 100x50.
    ''' </summary>
    Sub ResizeImage(ByVal LoadFrom As String, ByVal SaveTo As String, ByVal size As Size, Optional ByVal preserveAspectRatio As Boolean = False)
        Dim newWidth As Int32
        Dim newHeight As Int32
        Dim originalImage As New Bitmap(LoadFrom)
        If preserveAspectRatio Then
            Dim originalWidth As Int32 = originalImage.Width
            Dim originalHeight As Int32 = originalImage.Height
            Dim percentWidth As Single = CSng(size.Width) / CSng(originalWidth)
            Dim percentHeight As Single = CSng(size.Height) / CSng(originalHeight)
            Dim percent As Single = If(percentHeight < percentWidth, percentHeight, percentWidth)
            newWidth = CInt(originalWidth * percent)
            newHeight = CInt(originalHeight * percent)
        Else
            ' Otherwise the image is stretched to exactly the requested size. A width or height of
            ' zero makes the new Bitmap throw.
            newWidth = size.Width
            newHeight = size.Height
        End If
        Dim resizedImage As New Bitmap(newWidth, newHeight)
        Using graphicsHandle As Graphics = Graphics.FromImage(resizedImage)
            graphicsHandle.InterpolationMode = InterpolationMode.HighQualityBicubic
            graphicsHandle.DrawImage(originalImage, 0, 0, newWidth, newHeight)
        End Using
        resizedImage.Save(SaveTo, originalImage.RawFormat)
        resizedImage.Dispose()
        ' The original is disposed only after saving, because its RawFormat is read for the Save
        ' call.
        originalImage.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a MailMessage from the reader's current row: semicolon-separated To, CC and BCC
    ''' lists, subject, bodies and attachment paths. Entries that fail IsValidEmailFormat are
    ''' dropped without an error. Any exception is logged and Nothing is returned, which
    ''' SendAllMails counts as a failed attempt.
    ''' </summary>
    Function CreateMailMessageFromDatabase(ByVal dt As OleDb.OleDbDataReader) As MailMessage
        Try
            Dim emailaddress As String
            Dim recipients() As String
            ' MailMessage-Objekt erzeugen
            Dim myMail = New MailMessage()
            ' Absender bestimmen
            If dt("emFrom") <> "" Then
                myMail.From = New MailAddress(dt("emFrom"))
            End If

            ' Empfänger To
            recipients = dt("emTo").ToString.Split(";")
            ' nur gültige Empfänger übernehmen
            For Each emailaddress In recipients
                ' Trailing semicolons leave empty entries, which the format check rejects.
                emailaddress = Trim(emailaddress)
                ' nur gültige Emailadressen übergeben
                If IsValidEmailFormat(emailaddress) Then
                    myMail.To.Add(New MailAddress(emailaddress))
                End If
            Next
            ' Empfänger CC
            recipients = dt("emCC").ToString.Split(";")
            ' nur gültige Empfänger übernehmen
            For Each emailaddress In recipients
                emailaddress = Trim(emailaddress)
                ' nur gültige Emailadressen übergeben
                If IsValidEmailFormat(emailaddress) Then
                    myMail.CC.Add(New MailAddress(emailaddress))
                End If
            Next
            ' Empfänger BCC
            recipients = dt("emBCC").ToString.Split(";")
            ' nur gültige Empfänger übernehmen
            For Each emailaddress In recipients
                emailaddress = Trim(emailaddress)
                ' nur gültige Emailadressen übergeben
                If IsValidEmailFormat(emailaddress) Then
                    myMail.Bcc.Add(New MailAddress(emailaddress))
                End If
            Next
            ' ReplyTo
            myMail.ReplyToList.Add(myMail.From)
            ' Subject
            myMail.Subject = tNZ(dt("emSubject"), "")
            ' Textfelder holen
            Dim emHTMLBody As String = tNZ(dt("emHTMLBody"), "")
            Dim emBody As String = tNZ(dt("emBody"), "")

            ' Hat der Datensatz ein Textfeld ?
            If emHTMLBody = "" And emBody <> "" Then
                ' Plain text alone is sent as a non-HTML body. With both bodies empty, none of the
                ' three branches runs and the body stays empty.
                myMail.Body = emBody
                myMail.IsBodyHtml = False
            End If

            ' Hat der Datensatz ein HTML Textfeld ?
            If emHTMLBody <> "" And emBody = "" Then
                myMail.Body = emHTMLBody
                myMail.IsBodyHtml = True
            End If

            ' Wenn beide da sind, nehmen wir TextBody als Body und HtmlBody als alternative
            If emHTMLBody <> "" And emBody <> "" Then
                ' The plain text becomes the main body and the HTML is added as a text/html
                ' alternate view.
                myMail.Body = emBody
                myMail.IsBodyHtml = False
                Dim emailView2 As AlternateView = AlternateView.CreateAlternateViewFromString(emHTMLBody, Nothing, System.Net.Mime.MediaTypeNames.Text.Html)
                myMail.AlternateViews.Add(emailView2)
            End If

            ' Attachments Feld aufbereiten und splitten:
            recipients = dt("emAttachments").ToString.Split(";")
            ' The recipients array is reused here for attachment paths. Each non-blank path is
            ' opened as a file attachment, and a missing file throws into the Catch below.
            For Each s As String In recipients
                If Trim(s) <> "" Then
                    myMail.Attachments.Add(New System.Net.Mail.Attachment(Trim(s)))
                End If
            Next
            Return myMail
        Catch ex As Exception
            LogError("CreateMail:" & ex.Message)
            Return Nothing
        End Try
    End Function


    '=================================================================
    ' This method returns the path of the assembly file.
    '=================================================================
    Public Function GetAppPath() As String
        Return AppDomain.CurrentDomain.BaseDirectory & ""
    End Function

    ''' <summary>
    ''' Writes all settings into the Einstellungen section of the config file in the program folder.
    ''' Passwords and the connect string are stored encrypted, and any failure is ignored.
    ''' </summary>
    Sub SaveConfig()
        Try
            Dim buf As String = GetAppPath()
            Dim retval As Long
            ' When the path ends with a separator, only that separator is cut off, e.g. C:\App\
            ' becomes C:\App before the file name is appended.
            buf = buf.Substring(0, buf.LastIndexOf(IO.Path.DirectorySeparatorChar))
            buf = buf & "\" & "sybeVel.config"
            glbConfigFile = buf
            retval = WritePrivateProfileString("Einstellungen", "Server", glbServer, buf)
            retval = WritePrivateProfileString("Einstellungen", "Port", CStr(glbPort), buf)
            ' Booleans are stored as -1 or 0, which LoadConfig turns back into Boolean with
            ' Val(...) <> 0.
            retval = WritePrivateProfileString("Einstellungen", "UseSSL", IIf(glbUseSSL = True, "-1", "0"), buf)
            retval = WritePrivateProfileString("Einstellungen", "Username", glbUsername, buf)
            ' LoadConfig reverses this with AES_Decrypt and the same key argument.
            retval = WritePrivateProfileString("Einstellungen", "PWD", AES_Encrypt(glbPWD, "CONFIG_KEY_PLACEHOLDER"), buf)
            retval = WritePrivateProfileString("Einstellungen", "SendDirect", IIf(glbSendDirect = True, "-1", "0"), buf)
            retval = WritePrivateProfileString("Einstellungen", "SplitRecipients", glbSplitRecipients, buf)
            retval = WritePrivateProfileString("Einstellungen", "SaveToEmL", IIf(glbSaveToEML = True, "-1", "0"), buf)
            retval = WritePrivateProfileString("Einstellungen", "Interval", CStr(glbInterval), buf)
            retval = WritePrivateProfileString("Einstellungen", "Datenanbindung", glbDatenanbindung, buf)
            retval = WritePrivateProfileString("Einstellungen", "Datenpfad", glbDatenpfad, buf)
            retval = WritePrivateProfileString("Einstellungen", "Datenconnect", EncryptODBC(glbDatenconnect), buf)
            retval = WritePrivateProfileString("Einstellungen", "Database Password", AES_Encrypt(glbDatabasePassword, "CONFIG_KEY_PLACEHOLDER"), buf)
            retval = WritePrivateProfileString("Einstellungen", "EMailpfad", glbEmailpfad, buf)
            retval = WritePrivateProfileString("Einstellungen", "Systemmail", glbSystemmail, buf)
        Catch ex As Exception
        End Try
    End Sub

    '=================================================================
    ' This method loads the path and file information from the config file.
    '=================================================================
    Function LoadConfig()
        Dim buf As String
        ' Returns False, after logging, when the config file is missing or reading throws. Keys
        ' that are absent leave the previous global values in place.
        Try
            buf = GetAppPath()
            buf = buf.Substring(0, buf.LastIndexOf(IO.Path.DirectorySeparatorChar))
            buf = buf & "\" & "sybeVel.config"
            If FileIO.FileSystem.FileExists(buf) = False Then
                LogError("Konfigurationsdatei " & buf & " nicht gefunden.")
                Return False
            End If
            glbConfigFile = buf
            ' Each value is read into a 160-character buffer, so longer values come back cut to
            ' fit. Retval is the number of characters copied.
            Dim temp As String = Space(160)
            Dim Retval As Long = GetPrivateProfileString("Einstellungen", "Server", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbServer = temp.Substring(0, Retval).Trim
            Retval = GetPrivateProfileString("Einstellungen", "Port", "", temp, Len(temp), (buf))
            ' glbPort is Long, so the text is converted implicitly. A non-numeric value throws and
            ' ends loading with False.
            If Retval > 0 Then glbPort = temp.Substring(0, Retval).Trim
            Retval = GetPrivateProfileString("Einstellungen", "UseSSL", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbUseSSL = Val(temp.Substring(0, Retval)) <> 0

            Retval = GetPrivateProfileString("Einstellungen", "Username", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbUsername = temp.Substring(0, Retval).Trim
            Retval = GetPrivateProfileString("Einstellungen", "PWD", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbPWD = temp.Substring(0, Retval).Trim
            ' AES_Decrypt is applied to glbPWD whether or not the key was found.
            glbPWD = AES_Decrypt(glbPWD, "CONFIG_KEY_PLACEHOLDER")
            Retval = GetPrivateProfileString("Einstellungen", "SendDirect", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbSendDirect = Val(temp.Substring(0, Retval).Trim) <> 0
            Retval = GetPrivateProfileString("Einstellungen", "SplitRecipients", "", temp, Len(temp), (buf))
            ' Val reads the leading number, so text without digits is stored as 0.
            If Retval > 0 Then glbSplitRecipients = Val(temp.Substring(0, Retval).Trim)
            Retval = GetPrivateProfileString("Einstellungen", "SaveToEML", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbSaveToEML = Val(temp.Substring(0, Retval).Trim) <> 0
            Retval = GetPrivateProfileString("Einstellungen", "Interval", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbInterval = Val(temp.Substring(0, Retval).Trim)
            Retval = GetPrivateProfileString("Einstellungen", "Datenanbindung", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbDatenanbindung = temp.Substring(0, Retval)
            Retval = GetPrivateProfileString("Einstellungen", "Datenconnect", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbDatenconnect = temp.Substring(0, Retval)
            Retval = GetPrivateProfileString("Einstellungen", "Datenpfad", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbDatenpfad = temp.Substring(0, Retval)
            Retval = GetPrivateProfileString("Einstellungen", "Database Password", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbDatabasePassword = temp.Substring(0, Retval).Trim
            glbDatabasePassword = AES_Decrypt(glbDatabasePassword, "CONFIG_KEY_PLACEHOLDER")
            Retval = GetPrivateProfileString("Einstellungen", "SystemMail", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbSystemmail = temp.Substring(0, Retval)
            Retval = GetPrivateProfileString("Einstellungen", "EMailpfad", "", temp, Len(temp), (buf))
            If Retval > 0 Then glbEmailpfad = temp.Substring(0, Retval)
            ' An empty mail path falls back to GetOption with the same name.
            If glbEmailpfad = "" Then glbEmailpfad = GetOption("EMailpfad")
            Return True
        Catch
            LogError("Konfigurationsdatei  nicht lesbar.")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lowers both the calling thread and the whole process to below-normal priority.
    ''' </summary>
    Sub SetThreadPriorityLow()
        Threading.Thread.CurrentThread.Priority = Threading.ThreadPriority.BelowNormal
        Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.BelowNormal
    End Sub

    ''' <summary>
    ''' Sends every queued row that is due, released, in Status 2, below MAIL_MAX_ERRORS failures
    ''' and without a SendeDatum, earliest planned time first. Each row becomes a MailMessage that
    ''' goes out by the path the settings choose. The row is then either stamped as sent with Status
    ''' 0, or given a higher ec, the collected error text and a later planned time.
    ''' </summary>
    Sub SendAllMails()
        If Not LoadConfig() Then
            LogError("Konfigurationsdatei nicht gefunden")
            Exit Sub
        End If
        ' The database option wins over the config file value. Then come Vorlagenpfad and the
        ' program folder. The trailing backslash lets the .eml file names below be appended.
        glbEmailpfad = GetOption("EMailpfad")
        If glbEmailpfad = "" Then glbEmailpfad = GetOption("Vorlagenpfad")
        If glbEmailpfad = "" Then glbEmailpfad = Application.ExecutablePath.Substring(0, Application.ExecutablePath.LastIndexOf(IO.Path.DirectorySeparatorChar))
        If glbEmailpfad <> "" And (Not glbEmailpfad.EndsWith("\")) Then glbEmailpfad = glbEmailpfad & "\"

        ' The relay probe is skipped for direct sending, which contacts MX hosts instead.
        If Not glbSendDirect Then
            ' Versandknoten prüfen
            If Not TestMailserver(glbServer, glbPort) Then
                LogError("SMTP-Server " & glbServer & ":" & glbPort & " reagiert nicht!" & vbCrLf)
                Exit Sub
            End If
        End If
        ' Datenbankverbindung prüfen
        If dbConn Is Nothing Then Connect()
        If dbConn Is Nothing Then Exit Sub
        Dim tableOwner = getTableOwner("EMailsToSend")
        If tableOwner <> "" Then
            tableOwner = tableOwner & ".EMailsToSend"
        Else
            tableOwner = "EMailsToSend"
        End If
        If dbConn.State <> ConnectionState.Open Then dbConn.Open()
        If dbConn.State <> ConnectionState.Open Then Exit Sub
        Dim s As String
        ' NOW() is evaluated by the database. Rows with SendeDatum set are never selected again.
        s = "SELECT * FROM " & tableOwner & " WHERE (SendeDatumGeplant<NOW()) AND (Freigabe=-1) AND (Status=2) AND (ec<" & MAIL_MAX_ERRORS & ") AND (SendeDatum Is Null)  ORDER BY SendeDatumGeplant"
        Dim cmd As New OleDb.OleDbCommand ' erstelle ein geeignetes OleDbCommand-Objekt
        cmd.CommandText = s
        cmd.Connection = dbConn
        Dim reader As OleDb.OleDbDataReader
        Dim m As MailMessage
        Dim ec As Long
        Dim res As Boolean
        Dim FileRoot As String
        Try
            reader = cmd.ExecuteReader
        Catch ex As Exception
            LogError("Fehler beim Datenbankzugriff:" & ex.Message)
            Exit Sub
        End Try

        While reader.Read
            ' glbLasterror and ec are reset for each row, so only this row's errors decide the
            ' update below.
            glbLasterror = ""
            ec = 0
            m = CreateMailMessageFromDatabase(reader)
            If Not m Is Nothing Then
                If glbSendDirect Then
                    res = SendMailDirect(m, tableOwner, reader("emID"))
                Else
                    ' Splitting applies only when the recipient total exceeds a positive
                    ' glbSplitRecipients. With a limit of 10, a message to 12 recipients goes
                    ' through SendMailSplit, and a message to 10 goes through SendMail.
                    If m.To.Count + m.CC.Count + m.Bcc.Count > glbSplitRecipients And glbSplitRecipients > 0 Then
                        res = SendMailSplit(m, glbServer, glbPort, glbUseSSL, glbUsername, glbPWD, tableOwner, reader("emID"))
                    Else
                        res = SendMail(m, glbServer, glbPort, glbUseSSL, glbUsername, glbPWD)
                    End If
                End If

                ' The LogError call also makes glbLasterror non-empty, which selects the retry
                ' branch below.
                If Not res Then
                    LogError("Mail " & reader("emID") & " nicht gesendet.")
                    ec = 1
                Else
                    If glbSaveToEML Then
                        FileRoot = glbEmailpfad & reader("emID") & ".eml"
                        ' The message is rebuilt from the row for the .eml copy, because the split
                        ' path clears and refills its recipient lists.
                        m = CreateMailMessageFromDatabase(reader)
                        SaveMail(m, FileRoot)
                    End If
                End If
            Else
                LogError("Mail " & reader("emID") & " konnte nicht erzeugt werden.")
                ec = 1
            End If
            ' Fehler und erneuter Fehler....
            If glbLasterror <> "" Then
                ' Übertragungsversuche hochzählen. Bei MAIL_MAX_ERRORS Versuchen wird die Mail abgewiesen.
                ' Die Übertragungsversuche werden quadratisch erhöht: 2^1, 2^2, 2^3 usw.
                ec = ec + reader("ec")
                ' Worked example of the retry delay: a first failure gives ec 1 and a 1-hour wait,
                ' then 2, 4 and 8 hours. Once ec reaches MAIL_MAX_ERRORS (4), the query above no
                ' longer selects the row.
                Dim zd As DateTime = Now.AddHours(2 ^ (ec - 1))
                ' Status stays 2, so the row is selected again once the new planned time has
                ' passed.
                s = "UPDATE " & tableOwner & " SET ec=" & ec & ",LetzterFehler=?,Status=2, SendeDatumGeplant='" & zd.ToString("yyyy-MM-dd HH:mm:ss") & "' WHERE emID=?"
            Else
                ' Status 0 together with the SendeDatum stamp keeps the row out of later queries.
                s = "UPDATE " & tableOwner & " SET SendeDatum='" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "',Status=0 WHERE emID=?"
            End If
            Dim updateCmd As New OleDb.OleDbCommand(s, dbConn)
            ' Parameters are added in placeholder order: the error text only for the failure
            ' UPDATE, then emID for both statements.
            If glbLasterror <> "" Then updateCmd.Parameters.AddWithValue("?", glbLasterror)
            updateCmd.Parameters.AddWithValue("?", reader("emID"))
            updateCmd.ExecuteNonQuery()
        End While
        reader.Close()
    End Sub

    ''' <summary>
    ''' Prints to the debug output and appends the message plus a semicolon to glbLasterror.
    ''' SendAllMails stores that text in LetzterFehler and treats any content as a failed row.
    ''' </summary>
    Sub LogError(ByVal msg)
        Debug.Print(msg)
        glbLasterror = glbLasterror & msg & ";"
    End Sub

End Module
