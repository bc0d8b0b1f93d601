Imports System.IO
Imports Xunit

Public Class KeyAdvAllTests

    <Fact>
    Public Sub LicenceTypesGiveTheSevenTypes()
        ' The entries' ItemData codes are not contiguous (no 4 or 6 to 9), so index 5 holds code
        ' 10 and index 6 holds code 11.
        Dim Tipi = KeyAdv_All.cmbTIPOparams()

        Assert.Equal(7, Tipi.Length)
        Assert.Equal(New Short() {0, 1, 2, 3, 5, 10, 11}, Array.ConvertAll(Tipi, Function(t) t.ItemData))
        Assert.Equal("Stand Alone / FULL", Tipi(0).TitleInKey)
        Assert.Equal("Stand Alone / LITE PLUS", Tipi(2).TitleInKey)
        Assert.Equal("MASTER LICENSE", Tipi(5).TitleInMainForm)
    End Sub

    <Fact>
    Public Sub FormFieldHelpersPadCutAndSetControls()
        ' FixedLenString pads with spaces on the right up to the length and cuts anything longer;
        ' a length of 0 gives the empty string.
        Assert.Equal("AB   ", KeyAdv_All.FixedLenString("AB", 5))
        Assert.Equal("ABC", KeyAdv_All.FixedLenString("ABCDEF", 3))
        Assert.Equal("", KeyAdv_All.FixedLenString("ABC", 0))

        Dim Field As Control = New TextBox()
        ' SetSPN sets the text, the enabled state and a back colour that follows it: white when
        ' enabled, LightGray when disabled.
        KeyAdv_All.SetSPN(Field, "ACME", True)
        Assert.Equal("ACME", Field.Text)
        Assert.True(Field.Enabled)
        Assert.Equal(Drawing.Color.White, Field.BackColor)
        KeyAdv_All.SetSPN(Field, "", False)
        Assert.False(Field.Enabled)
        Assert.Equal(Drawing.Color.LightGray, Field.BackColor)
    End Sub

    <Fact>
    Public Sub KeyFileIsFoundAndReadAsRecords()
        Using New WindowsFolder()
            ' Seven records, each padded to 200 characters; GetParams gives back one slot more
            ' than that, and the eighth slot stays Nothing.
            WindowsFolder.WriteKeyFile("ACME SPA", "DEMO", "WB1", "", "010200", "LAST", "KEY")

            ' GetKeyFileName has to run before KeyFileExists and KeyFileName are read, since it is
            ' the call that sets them.
            KEY_00.GetKeyFileName()
            Assert.True(KEY_00.KeyFileExists)
            Assert.EndsWith("Test.Key", KEY_00.KeyFileName)

            Dim ak = KeyAdv_All.GetParams()
            Assert.Equal(8, ak.Length)
            Assert.Equal(KeyAdv_All.FixedLenString("ACME SPA", 200), ak(0))
            Assert.Equal("KEY", Trim(ak(6)))
            Assert.Null(ak(7))
        End Using
    End Sub

    <Fact>
    Public Sub KeyFileOf100BytesOrLessIsIgnored()
        Using New WindowsFolder()
            ' A 100-character file is left out, so KeyFileName stays empty, just as it would with
            ' no file at all.
            File.WriteAllText(WindowsFolder.KeyFilePath("Test.Key"), New String("x"c, 100))

            KEY_00.GetKeyFileName()
            Assert.False(KEY_00.KeyFileExists)
            Assert.Equal("", KEY_00.KeyFileName)
        End Using
    End Sub

End Class
