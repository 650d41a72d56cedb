''' <summary>
''' Tests the queue list of Form1, over the Access data file and over MariaDB. Each test builds its
''' data first and adds rows with AddMail, where a sent row has a SendeDatum and Status 0 and an
''' unsent one Status 2. It then opens the form and works its buttons, answering each message box
''' through Answering.
''' </summary>
Public Class QueueTests
    Private Function FormWithMails() As Form1
        Dim folder As String = MakeAccessData()
        ' MakeAccessData must run first: it opens the connection AddMail writes through, and the
        ' config written after it points the form at that folder.
        AddMail("m1", Nothing)
        AddMail("m2", "2026-12-01 10:05:00")
        WriteConfig("Datenanbindung=Access-Datenbank", "Datenpfad=" & folder)
        Dim f As Form1 = ShowForm()
        ' Unchecked so that the already sent m2 is listed as well.
        f.chkHideMails.Checked = False
        Return f
    End Function

    Private Sub SelectMail(f As Form1, id As String)
        f.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = id).Selected = True
    End Sub

    <Fact>
    Sub DeleteRemovesSelectedMailAfterYes()
        Using f As Form1 = FormWithMails()
            SelectMail(f, "m1")
            Answering(DialogResult.No, AddressOf f.Button14.PerformClick)
            Assert.Equal(2, f.ListView1.Items.Count)
            SelectMail(f, "m1")
            ' Yes to a single box captioned "Löschen?" removes the row from the table and from the
            ' list.
            Assert.Equal({"Löschen?"}, Answering(DialogResult.Yes, AddressOf f.Button14.PerformClick))
            Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM EMailsToSend WHERE emID = ?", "m1").ExecuteScalar()))
            Assert.Equal({"m2"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        End Using
    End Sub

    <Fact>
    Sub ResendPutsSentMailBackInQueue()
        Using f As Form1 = FormWithMails()
            SelectMail(f, "m2")
            Answering(DialogResult.Yes, AddressOf f.Button15.PerformClick)
            Using r As Data.Common.DbDataReader = Sql("SELECT ec, SendeDatum, Status, LetzterFehler, Freigabe, SendeDatumGeplant FROM EMailsToSend WHERE emID = ?", "m2").ExecuteReader()
                Assert.True(r.Read())
                ' The resent row is back to unsent: counter 0, no SendeDatum, Status 2, the error
                ' text cleared, Freigabe -1, and a planned date of about now.
                Assert.Equal({"0", "", "2", "", "-1"}, {r(0) & "", r(1) & "", r(2) & "", r(3) & "", r(4) & ""})
                Assert.InRange(CDate(r(5)), Now.AddMinutes(-1), Now.AddMinutes(1))
            End Using
            ' m2 is unsent now, so hiding sent mails still leaves both rows listed.
            f.chkHideMails.Checked = True
            Assert.Equal(2, f.ListView1.Items.Count)
        End Using
    End Sub

    <Fact>
    Sub QueueThroughOdbcConnectStringComesFromMariaDB()
        ' Drops and recreates the tables in MariaDB; the config then gives the form the same
        ' connect string, encrypted. db3 is sent, so with sent mails hidden the count is 2 Mails.
        Dim connect As String = MakeMariaData()
        AddMail("db1", Nothing)
        AddMail("db2", Nothing)
        AddMail("db3", "2026-12-01 10:05:00")
        WriteConfig("Datenanbindung=ODBC-Verbindung", "Datenconnect=" & EncryptODBC(connect))
        Using f As Form1 = ShowForm()
            Assert.Equal("2 Mails", f.lblMailCount.Text)
            SelectMail(f, "db1")
            Answering(DialogResult.Yes, AddressOf f.Button14.PerformClick)
            Assert.Equal({"db2"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        End Using
    End Sub
End Class
