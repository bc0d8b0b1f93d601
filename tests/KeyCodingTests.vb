Imports Xunit

Public Class KeyCodingTests

    <Fact>
    Public Sub KeyConvMakesLastSaveAndKey()
        Dim LastSave As String = ""
        ' serial 1000 + "AB" (65 + 66) = 1131
        Dim Key As String = KEY_00.KeyConv(1000, LastSave, "AB", "", 0, 0, "", "", 0, 0)

        ' KeyConv fills LastSave through its ByRef argument; the pattern leaves the key's first
        ' two characters unchecked and fixes the rest.
        Assert.Equal("yBBDyByB", LastSave)
        Assert.True(Key Like "??3z5JzzhT", Key)
    End Sub

    <Fact>
    Public Sub KeySerNumGetGivesBackTheSerial()
        Dim LastSave As String = ""
        ' KeySerNumGet gets the serial back from LastSave and the same company, title, 25-digit
        ' string, path and last argument; the install type and the 3 are not passed to it.
        KEY_00.KeyConv(123456789, LastSave, "ACME SPA", "Stand Alone / FULL", 0, 2, "0000100002000030000400005", "C:\Acme", 3, 7)

        Assert.Equal(123456789, KEY_00.KeySerNumGet(LastSave, "ACME SPA", "Stand Alone / FULL", "0000100002000030000400005", "C:\Acme", 7))
        ' Changing only the company gives a different number, so the company name is part of the
        ' coding.
        Assert.NotEqual(123456789, KEY_00.KeySerNumGet(LastSave, "ACME SRL", "Stand Alone / FULL", "0000100002000030000400005", "C:\Acme", 7))
    End Sub

    <Fact>
    Public Sub WebUsersAddTheBarPart()
        Dim LastSave As String = ""
        Dim Key As String = KEY_00.KeyConv(1000, LastSave, "AB", "", 0, 0, "", "", 0, 0)
        ' LastSave is overwritten by this second call. A non-zero ninth argument (12 here) appends
        ' "|" and a four-character part to the otherwise identical key.
        Dim WebKey As String = KEY_00.KeyConv(1000, LastSave, "AB", "", 0, 0, "", "", 12, 0)

        Assert.DoesNotContain("|", Key)
        Assert.Equal(Key & "|yDGF", WebKey)
    End Sub

    <Fact>
    Public Sub TwentyDigitContemporaryIsPaddedTo25()
        Dim Short20 As String = "00001000020000300004"
        Dim Save20 As String = "", Save25 As String = ""

        Dim Key20 As String = KEY_00.KeyConv(1000, Save20, "AB", "", 0, 0, Short20, "", 0, 0)
        ' A 20-digit string and the same string with "00000" appended give the same LastSave and
        ' key, and KeySerNumGet takes the 20-digit form too.
        Dim Key25 As String = KEY_00.KeyConv(1000, Save25, "AB", "", 0, 0, Short20 & "00000", "", 0, 0)
        Assert.Equal(Save25, Save20)
        Assert.Equal(Key25, Key20)

        Assert.Equal(1000, KEY_00.KeySerNumGet(Save20, "AB", "", Short20, "", 0))
    End Sub

End Class
