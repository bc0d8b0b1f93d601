Imports Xunit

Public Class MachineTests

    <Fact>
    Public Sub MachineIdentityGivesSerialAndFolders()
        Using Folder As New WindowsFolder()
            ' WINDIR is set in lower case, yet GetWinDir gives the folder back as the upper-case
            ' Name, and with True it appends "\SYSTEM32".
            Environment.SetEnvironmentVariable("WINDIR", Folder.Name.ToLower())

            Assert.True(KEY_00.GetSerialNum() > 0)
            Assert.Equal(Folder.Name, KEY_00.GetWinDir(False))
            Assert.Equal(Folder.Name & "\SYSTEM32", KEY_00.GetWinDir(True))
        End Using
    End Sub

    <Fact>
    Public Sub InstallationRecordCountsInstallations()
        Using New WindowsFolder()
            Dim Exists As Boolean, Number As Integer

            ' A write reports whether a record was already there and the count after it: 1 for the
            ' first, then 2; a read (False) leaves the count at 2.
            KEY_00.KeyUninstallFile(Exists, True, Number)
            Assert.False(Exists)
            Assert.Equal(1, Number)
            KEY_00.KeyUninstallFile(Exists, True, Number)
            Assert.True(Exists)
            Assert.Equal(2, Number)

            KEY_00.KeyUninstallFile(Exists, False, Number)
            Assert.True(Exists)
            Assert.Equal(2, Number)
        End Using
    End Sub

    <Fact>
    Public Sub InstallationRecordAllowsAndRemovesCompanyPaths()
        Using New WindowsFolder()
            Dim Exists As Boolean, Number As Integer, LetItRun As Boolean

            KEY_00.KeyUninstallFile(Exists, True, Number, 4, "C:\Acme", False)
            ' The path is read back in lower case and still found, and with mode 4 LetItRun comes
            ' back False.
            KEY_00.KeyUninstallFile(Exists, False, Number, 4, "c:\acme", LetItRun)
            Assert.True(Exists)
            Assert.False(LetItRun)

            ' After the mode 8 write with True, a mode 8 read reports no record, a count of 0 and
            ' LetItRun True.
            KEY_00.KeyUninstallFile(Exists, True, Number, 8, "C:\Acme", True)
            LetItRun = False
            KEY_00.KeyUninstallFile(Exists, False, Number, 8, "C:\Acme", LetItRun)
            Assert.False(Exists)
            Assert.True(LetItRun)
            Assert.Equal(0, Number)
        End Using
    End Sub

    <Fact>
    Public Sub InstallationRecordReadWithoutRecordSaysNothingIsThere()
        Using New WindowsFolder()
            ' Exists and Number start at True and 5, so the asserts show a read with no record
            ' sets them to False and 0.
            Dim Exists As Boolean = True, Number As Integer = 5

            KEY_00.KeyUninstallFile(Exists, False, Number, 4, "C:\Acme")
            Assert.False(Exists)
            Assert.Equal(0, Number)
        End Using
    End Sub

End Class
