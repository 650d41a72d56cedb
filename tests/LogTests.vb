''' <summary>
''' Tests the log tab: of four files written into the program folder, only the two named mail*.log
''' should be listed, and Button11 answered Yes deletes the selected file and its entry; Finally
''' removes all four so later tests find none.
''' </summary>
Public Class LogTests
    <Fact>
    Sub LogListHoldsMailLogsAndDeleteRemovesSelected()
        Dim names() As String = {"mail1.log", "mail2.log", "mail.txt", "dienst.log"}
        For Each name As String In names
            File.WriteAllText(Path.Combine(AppDir, name), "Protokoll")
        Next
        Try
            WriteConfig("Datenanbindung=Access-Datenbank", "Datenpfad=" & MakeAccessData())
            Using f As Form1 = ShowForm()
                f.TabControl1.SelectedIndex = 1
                ' Sorted first, as the order in which the files are listed is not fixed.
                Assert.Equal({"mail1.log", "mail2.log"}, f.ListBox1.Items.Cast(Of String).OrderBy(Function(n) n))
                f.ListBox1.SelectedItem = "mail1.log"
                Answering(DialogResult.Yes, AddressOf f.Button11.PerformClick)
                Assert.False(File.Exists(Path.Combine(AppDir, "mail1.log")))
                Assert.Equal({"mail2.log"}, f.ListBox1.Items.Cast(Of String))
            End Using
        Finally
            For Each name As String In names
                File.Delete(Path.Combine(AppDir, name))
            Next
        End Try
    End Sub
End Class
