Imports Xunit

' The licence check's refusals: no test makes a key for this machine's serial number.
Public Class LicenceCheckTests

    ''' <summary>
    ''' wkey and wResult start at -1 and True, so the asserts show that a refused check leaves wkey
    ''' and the company untouched and sets wResult to False itself.
    ''' </summary>
    Private Shared Function Check(ByVal ChkUninstall As Boolean) As Boolean
        Dim wkey As Short = -1, wResult As Boolean = True, wCompany As String = "", wContemporary As String = "", wCUpath As String = ""
        KEY_00.ChiaveIntSW(wkey, wResult, wCompany, ChkUninstall, wContemporary, wCUpath)
        Assert.Equal(-1, wkey)
        Assert.Equal("", wCompany)
        Return wResult
    End Function

    <Fact>
    Public Sub KeyForAnotherSerialOrAlteredIsRefused()
        Using New WindowsFolder()
            ' The key is made for this machine's serial plus one, with install type 2, one user
            ' and type 0.
            WindowsFolder.WriteKeyFileFor(KEY_00.GetSerialNum() + 1, 2, 1, 0)
            Assert.False(Check(False))

            Dim ak = KeyAdv_All.GetParams()
            ak(0) = "ACME SRL"
            ' GetParams gives eight slots with the last one Nothing, so only the seven records are
            ' written back, now with a company the key was not made for.
            WindowsFolder.WriteKeyFile(ak.Take(7).ToArray())
            Assert.False(Check(True))
        End Using
    End Sub

    <Fact>
    Public Sub InstallTypeOneWithoutChkUninstallIsRefused()
        Using New WindowsFolder()
            ' Install type 1 with no users, checked with ChkUninstall False.
            WindowsFolder.WriteKeyFileFor(KEY_00.GetSerialNum() + 1, 1, 0, 0)
            Assert.False(Check(False))
        End Using
    End Sub

    <Fact>
    Public Sub BoardRecordedAsUninstalledIsRefused()
        Using New WindowsFolder()
            ' Writes one installation record in the test's own Windows folder before the key file
            ' is written.
            KEY_00.KeyUninstallFile(False, True, 0)
            WindowsFolder.WriteKeyFileFor(KEY_00.GetSerialNum() + 1, 0, 1, 0)
            Assert.False(Check(True))
        End Using
    End Sub

    <Fact>
    Public Sub RecordedCountOtherThanTheKeysUsersIsRefused()
        Using New WindowsFolder()
            KEY_00.KeyUninstallFile(False, True, 0)
            ' Two writes leave a recorded count of 2, while the key below allows one user.
            KEY_00.KeyUninstallFile(False, True, 0)
            WindowsFolder.WriteKeyFileFor(KEY_00.GetSerialNum() + 1, 2, 1, 0)
            Assert.False(Check(False))
        End Using
    End Sub

End Class
