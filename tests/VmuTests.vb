''' <summary>
''' Checks the VMU menu items using cards made by Card, which are files of seeded random bytes. Save
''' drives the save item into a fresh file and returns the explorer command line caught by
''' Rig.CloseExplorer. A restore is verified by saving the card back and comparing bytes. A restore
''' is refused for a file of the wrong size, and it ends with a no-response error once the
''' controller is stopped.
''' </summary>
Public Class VmuTests
    ''' <summary>
    ''' The same seed always gives the same bytes and file name. The default 131072 bytes is 256
    ''' blocks of 512, the count the restore log reports.
    ''' </summary>
    Private Shared Function Card(seed As Integer, Optional size As Integer = 131072) As String
        Dim bytes(size - 1) As Byte
        Call New Random(seed).NextBytes(bytes)
        Dim file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "card" & seed & ".vmu")
        IO.File.WriteAllBytes(file, bytes)
        Return file
    End Function

    'Saves through the menu into a new file; gives the explorer's command line.
    Private Shared Function Save(rig As Rig) As String
        rig.FilePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "saved card.vmu")
        ' Deleted first so the comparison can only pass on bytes this save wrote.
        File.Delete(rig.FilePath)
        Dim explorer = Rig.CloseExplorer()
        rig.Form.SaveVMUMenuItem.PerformClick()
        Return explorer.Result
    End Function

    <Fact>
    Sub SaveVmuWritesTheCardAndOpensTheExplorer()
        Dim original = Card(1)
        Using rig As New Rig(card:=original)
            rig.OpenConnected()
            Dim explorer = Save(rig)
            Assert.Equal(File.ReadAllBytes(original), File.ReadAllBytes(rig.FilePath))
            Assert.Contains("Checksum retries: 0|VMU saved successfully", rig.Dialogs)
            Assert.Contains("vmuexplorer.exe|" + rig.FilePath + "|", explorer)
            Assert.Equal(1, rig.SaidCount("save: ended"))
        End Using
    End Sub

    <Fact>
    Sub RestoreVmuSendsTheCardAndRefusesOtherSizes()
        Using rig As New Rig(card:=Card(1))
            Dim form = rig.OpenConnected()
            ' This file is one byte short of a full card, so it is refused before any restore step
            ' is logged.
            rig.FilePath = Card(3, 131071)
            form.RestoreVMUMenuItem.PerformClick()
            Assert.Equal("Error|Selected file appears not to be a valid VMU.", rig.Dialogs.Last())
            Assert.Equal(0, rig.SaidCount("restore:"))

            Dim second = Card(2)
            rig.FilePath = second
            form.RestoreVMUMenuItem.PerformClick()
            Assert.Equal("Done|VMU restored successfully", rig.Dialogs.Last())
            Assert.True(Rig.Pump(Function() rig.SaidCount("restore: ended, 256 blocks stored") = 1))
            ' Saving reads the card back, so matching bytes show the restore reached it.
            Save(rig)
            Assert.Equal(File.ReadAllBytes(second), File.ReadAllBytes(rig.FilePath))

            rig.StopController()
            rig.FilePath = second
            Using watchdog As New Threading.Timer(Sub() form.ConPort.Close(), Nothing, 15000, Threading.Timeout.Infinite) 'ends a wait that never would
                form.RestoreVMUMenuItem.PerformClick()
            End Using
            Assert.Equal("Error|No response from controller", rig.Dialogs.Last())
            Assert.Equal("Idle", form.VMUProgress.Text)
        End Using
    End Sub

    <Fact>
    Sub ViewBackupRunsTheExplorerAndCleansUp()
        Using rig As New Rig(withController:=False)
            Dim form = rig.Open()
            rig.FilePath = Card(1)
            Dim explorer = Rig.CloseExplorer()
            form.ViewVMUMenuItem.PerformClick()
            Assert.Contains("vmuexplorer.exe|" + rig.FilePath + "|", explorer.Result)
            Assert.Equal({"Open VMU|" + rig.FilePath}, rig.Dialogs)
            Assert.Equal(New Size(331, 392), form.Size)
            ' Checked in the working directory: the explorer executable must not be left behind
            ' after viewing.
            Assert.False(File.Exists("vmuexplorer.exe"))
        End Using
    End Sub
End Class
