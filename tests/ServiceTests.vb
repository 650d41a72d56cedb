''' <summary>
''' Tests Form1's service control against the ServiceController in the program's own sources, which
''' keeps each state in a Shared dictionary keyed by service name. A controller made in a test
''' therefore shares its state with the form's own: the first test drives Button4, and the second
''' starts the service outside the form and waits for the form to show it.
''' </summary>
Public Class ServiceTests
    <Fact>
    Sub ButtonStartsAndStopsServiceAndStatusFollows()
        WriteConfig("Datenanbindung=Access-Datenbank", "Datenpfad=" & MakeAccessData())
        Using f As Form1 = ShowForm()
            f.TabControl1.SelectedIndex = 2
            Assert.Equal("Starten", f.Button4.Text)
            f.Button4.PerformClick()
            Assert.Equal("Beenden", f.Button4.Text)
            Assert.Equal("Status: gestartet", f.lblStatus.Text)
            f.Button4.PerformClick()
            Assert.Equal("Starten", f.Button4.Text)
            Assert.Equal("Status: beendet", f.lblStatus.Text)
        End Using
    End Sub

    <Fact>
    Sub TimerPollsServiceStartedElsewhere()
        WriteConfig("Datenanbindung=Access-Datenbank", "Datenpfad=" & MakeAccessData())
        ' This name must match the one the form controls, though not in case.
        Dim service As New System.ServiceProcess.ServiceController() With {.ServiceName = "SolvaTorMailer"}
        Using f As Form1 = ShowForm()
            Assert.Equal("Status: beendet", f.lblStatus.Text)
            service.Start()
            Try
                Dim deadline As Date = Now.AddSeconds(5)
                ' Waits up to five seconds, letting the form handle its pending messages so that
                ' the status timer's update reaches the label.
                While f.lblStatus.Text <> "Status: gestartet" AndAlso Now < deadline
                    Application.DoEvents()
                    Threading.Thread.Sleep(50)
                End While
                Assert.Equal("Status: gestartet", f.lblStatus.Text)
            Finally
                ' The state dictionary is Shared, so without this stop Running would carry over
                ' into later tests.
                service.Stop()
            End Try
        End Using
    End Sub
End Class
