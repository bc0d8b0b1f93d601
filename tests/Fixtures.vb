Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' A Windows folder of the test's own (WINDIR, upper case, under the working folder, with its SYSTEM32),
' and the key files the test writes in the program's folder; both are removed at the end.
Public Class WindowsFolder
    Implements IDisposable

    Public ReadOnly Name As String = "WIN" & Guid.NewGuid().ToString("N").ToUpper()

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Name, "SYSTEM32"))
        Environment.SetEnvironmentVariable("WINDIR", Name)
    End Sub

    Public Shared Function KeyFilePath(ByVal FileName As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FileName)
    End Function

    ' The key file's records, each padded to 200 characters, as GetParams reads them.
    Public Shared Sub WriteKeyFile(ByVal ParamArray Records() As String)
        File.WriteAllText(KeyFilePath("Test.Key"), String.Concat(Array.ConvertAll(Records, Function(r) KeyAdv_All.FixedLenString(r, 200))))
    End Sub

    ' A key file in the layout ChiaveIntSW reads, with its key made by KeyConv for the given serial number.
    Public Shared Sub WriteKeyFileFor(ByVal Serial As Integer, ByVal InstallType As Short, ByVal Users As Integer, ByVal TipoInt As Short)
        Dim LastSave As String = ""
        Dim Key As String = KEY_00.KeyConv(Serial, LastSave, "ACME SPA", "Stand Alone / FULL", TipoInt, InstallType, "", "", 0, 0)
        WriteKeyFile("ACME SPA", "", "", "", Format(InstallType, "00") & Format(Users, "00") & Format(TipoInt, "00") & KeyAdv_All.FixedLenString("Stand Alone / FULL", 30), LastSave, Key)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Name, True)
        File.Delete(KeyFilePath("Test.Key"))
    End Sub

End Class
