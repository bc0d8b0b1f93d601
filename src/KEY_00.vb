Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
''' <summary>
''' Validates a software licence against three sources: a key file in the application folder, the C:
''' volume serial number, and a tracking file in the Windows system directory. ChiaveIntSW drives
''' the check. It locates the key through GetKeyFileName, reads its 200-character blocks through
''' KeyAdv_All.GetParams and consults the tracking file through KeyUninstallFile. It then recovers a
''' serial with KeySerNumGet and rebuilds the expected key text with KeyConv. KeySerNumGet and
''' KeyConv compute the same checksum of company, type, contemporary and path text, so the first
''' undoes the numeric part the second encodes. The public KeyFileName and KeyFileExists fields
''' carry GetKeyFileName's result to GetParams.
''' </summary>
Public Module KEY_00

    ' --------------------------------------------
    '  Public
    ' --------------------------------------------

    Public KeyFileName As String
    ''' <summary>
    ''' True only when GetKeyFileName found a *.Key file larger than 100 bytes; it is set together
    ''' with KeyFileName.
    ''' </summary>
    Public KeyFileExists As Boolean

    Public KeyERR As Short

    ' --------------------------------------------
    '  Private
    ' --------------------------------------------

    Const k_b As String = "JzrTNGtqwp"
    ''' <summary>
    ''' Ten-character alphabets for the key encoding. A decimal digit d maps to the character at
    ''' position d+1 of k_d or k_b, and k_c supplies an extra character for digits 3 and 4. Looking
    ''' a character up with InStr and subtracting 1 gives back d, or -1 for a character not in the
    ''' alphabet.
    ''' </summary>
    Const k_c As String = "rUihvWdsPa"
    Const k_d As String = "RygBhWaNbY"

    ''' <summary>
    ''' Tracking file kept in the Windows system directory and read or rewritten by
    ''' KeyUninstallFile.
    ''' </summary>
    Const UninstallFileName As String = "IC32.Flt"

    Private Declare Function GetVolumeInformation Lib "kernel32" Alias "GetVolumeInformationA" (ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As String, ByVal nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Integer, ByRef lpMaximumComponentLength As Integer, ByRef lpFileSystemFlags As Integer, ByVal lpFileSystemNameBuffer As String, ByVal nFileSystemNameSize As Integer) As Integer
    Private Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Int32
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Int32

    Public dummy As Integer
    Public WaitSuccess As Boolean
    Public WaitEnd As Boolean
    Public Const WaitTimeOut As Integer = 30

    ' Funzioni

    Public Sub GetKeyFileName()

        Dim FoundFile As String

        KeyFileName = ""

        KeyFileExists = False

        ' Dir returns only the first match, so with several .Key files in the folder just one is
        ' considered; an empty result means none was found.
        FoundFile = Trim(VB.FileSystem.Dir(My.Application.Info.DirectoryPath & "\" & "*.Key"))

        If Not String.IsNullOrEmpty(FoundFile) Then
            ' Files of 100 bytes or fewer are ignored, which leaves KeyFileName empty and
            ' KeyFileExists False.
            If VB.FileSystem.FileLen(My.Application.Info.DirectoryPath & "\" & FoundFile) > 100 Then
                KeyFileName = My.Application.Info.DirectoryPath & "\" & FoundFile
                KeyFileExists = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the system directory when wSystem is True and the Windows directory otherwise, in
    ''' upper case and without the trailing null the API writes.
    ''' </summary>
    Public Function GetWinDir(ByRef wSystem As Boolean) As String

        Dim Ret As String
        Dim Ret2 As Integer
        Dim TempWinDir As String
        Dim wBuflen As Integer

        On Error Resume Next

        '
        ' Serve per avere la dir corretta (accorciando eventualmente)

        ' You simply need to trim your return string:

        Ret = New String(CChar(" "), 255)

        ' The API fills at most 255 characters of the space-filled buffer and ends the path with a
        ' null. Cutting at the first Chr(0) below drops that null along with the leftover spaces,
        ' so "C:\WINDOWS" plus Chr(0) and padding becomes "C:\WINDOWS".
        wBuflen = 255

        If wSystem Then
            Ret2 = CInt(GetSystemDirectory(Ret, wBuflen))
        Else
            Ret2 = CInt(GetWindowsDirectory(Ret, wBuflen))

        End If

        TempWinDir = VB.UCase(Trim(Ret))
        If InStr(TempWinDir, Chr(0)) > 0 Then TempWinDir = Left(TempWinDir, InStr(TempWinDir, Chr(0)) - 1)

        GetWinDir = VB.UCase(Trim(TempWinDir))

    End Function

    ''' <summary>
    ''' Sets wResult to True only after every check passes; on any early exit wResult stays False
    ''' and wkey and wCompany2 are left untouched. wContemporary and wCUpath are filled from the key
    ''' file, and wkey receives a level derived from the type digits. A True ChkUninstall relaxes
    ''' the install-count and install-type checks.
    ''' </summary>
    Public Sub ChiaveIntSW(ByRef wkey As Short, ByRef wResult As Boolean, ByRef wCompany2 As String, ByRef ChkUninstall As Boolean, ByRef wContemporary As String, ByRef wCUpath As String, Optional ByRef wEclients As Integer = 0)


        Dim SerialNum As Integer
        Dim KeyTmp As Integer
        Dim WebUsers As Integer
        Dim Ridirezione As String
        Dim KeyTmpStr As String
        Dim wCompany As String
        Dim wDEMO As String
        Dim WbSeriale As String
        Dim wInstallType As Short
        Dim wTipoInt As Short
        Dim wUsers As Integer
        Dim ContrvcType As String
        Dim ContrToNetUsers As Integer
        Dim wLastSave As String
        Dim ExistsKeyFile As Boolean
        Dim ItemNumInternal As Integer
        Dim Send_EMail_customized As Boolean
        Dim LetItRun As Boolean

        wResult = False

        ' A zero serial means GetVolumeInformation failed, because GetSerialNum adds one to any
        ' serial it reads.
        SerialNum = GetSerialNum()
        If SerialNum = 0 Then
            Exit Sub
        End If

        GetKeyFileName()

        Dim ak() As String
        ' ak(4) has a fixed layout: columns 1–2 install type, 3–4 users, 5–6 type, 7–36 type text,
        ' 37–61 the five-field contemporary string, 62–66 web users and 67–71 mobile users. ak(1)
        ' holds a 30-character field followed by the path.
        ak = KeyAdv_All.GetParams

        wCompany = Trim(ak(0))
        wDEMO = Trim(Left(ak(1), 30))
        wCUpath = Trim(Mid(ak(1), 31))
        WbSeriale = Trim(ak(2))
        wInstallType = Val(Mid(Trim(ak(4)), 1, 2))
        wUsers = Val(Mid(Trim(ak(4)), 3, 2))
        wTipoInt = Val(Mid(Trim(ak(4)), 5, 2))
        ContrvcType = Trim(Mid(ak(4), 7, 30))
        wContemporary = Trim(Mid(ak(4), 37, 25))
        WebUsers = Val(Mid(ak(4), 62, 5))
        ContrToNetUsers = Val(Mid(ak(4), 67, 5))
        wLastSave = Trim(ak(5))
        Ridirezione = Trim(ak(6))
        wEclients = 0


        ' These types are tracked per company path in the tracking file rather than by count, so
        ' the user count is zeroed.
        If wTipoInt = 4 Or wTipoInt = 8 Or wTipoInt = 9 Or wTipoInt = 10 Then
            wUsers = 0
        End If

        '' --------------------------------
        '' AttLicStart
        '' --------------------------------

        ExistsKeyFile = False
        ItemNumInternal = False
        Send_EMail_customized = False

        ' Send_EMail_customized is False, so KeyUninstallFile only reads the tracking file, and
        ' ExistsKeyFile and ItemNumInternal report what it holds.
        Call KeyUninstallFile(ExistsKeyFile, Send_EMail_customized, ItemNumInternal, wTipoInt, wCUpath, LetItRun)

        ' A recorded install count that differs from the key's user count stops validation unless
        ' ChkUninstall is True; a count of 0 always passes this test.
        If ItemNumInternal <> 0 And ItemNumInternal <> wUsers And wTipoInt <> 4 And wTipoInt <> 8 And wTipoInt <> 9 Then
            If Not ChkUninstall Then
                Exit Sub
            End If
        End If

        '' --------------------------------
        '' UninstallDongle
        '' --------------------------------

        If wInstallType = 1 And ChkUninstall = False Then
            ' Install type 1 is accepted only when ChkUninstall is True.
            Exit Sub
        End If

        '' --------------------------------
        '' UninstallDongle
        '' --------------------------------

        If wInstallType = 0 And ExistsKeyFile Then
            ' Install type 0 with an existing tracking record always ends here, and the message is
            ' shown only when ChkUninstall is False.
            If ChkUninstall = False Then
                MsgBox(" Board has been Uninstalled!")
            End If
            Exit Sub
        Else
            If ChkUninstall = False Then
                ' Without ChkUninstall, install type 2 needs a tracking record, while the
                ' per-company types must have none; for those types ExistsKeyFile means the path
                ' is already listed.
                If wInstallType = 2 And ExistsKeyFile = False Then
                    Exit Sub
                End If
                If ExistsKeyFile Then
                    If wTipoInt = 4 Or wTipoInt = 8 Or wTipoInt = 9 Or wTipoInt = 10 Then
                        Exit Sub
                    End If
                End If
            End If

            ' Recovers the serial encoded in the key's saved field, which must equal this
            ' machine's GetSerialNum result. Because wContemporary is passed ByRef, a 20-character
            ' value comes back padded with "00000".
            KeyTmp = KeySerNumGet(wLastSave, wCompany, ContrvcType, wContemporary, wCUpath, ContrToNetUsers)

            If SerialNum <> KeyTmp Then
                Exit Sub
            Else
                ' Rebuilds the expected key text from the same inputs; it must match the text
                ' stored in the key file exactly.
                KeyTmpStr = KeyConv(SerialNum, wLastSave, wCompany, ContrvcType, wTipoInt, wInstallType, wContemporary, wCUpath, WebUsers, ContrToNetUsers)

                ' When the stored text has no "|" part, the web-user suffix that KeyConv appends
                ' after "|" is dropped before comparing.
                If InStr(Ridirezione, "|") = 0 And InStr(KeyTmpStr, "|") > 0 Then
                    KeyTmpStr = Left(KeyTmpStr, InStr(KeyTmpStr, "|") - 1)
                End If

                If Ridirezione <> KeyTmpStr Then
                    Exit Sub
                Else
                    ' Reads the same columns as wTipoInt. Type 4 and any value above 9 leave wkey
                    ' as passed in, and types 6 to 9 also report the web-user column through
                    ' wEclients.
                    Select Case Val(Mid(Trim(ak(4)), 5, 2))
                        Case 0
                            wkey = 0
                        Case 1
                            wkey = 100
                        Case 2
                            wkey = 210
                        Case 3
                            wkey = 200
                        Case 4
                        Case 5
                            wkey = 300
                        Case 6, 7, 8, 9
                            wkey = 0
                            wEclients = Val(Mid(Trim(ak(4)), 62, 5))
                    End Select

                    wCompany2 = wCompany
                    wResult = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the C: volume serial made positive and increased by one, or 0 when the call fails.
    ''' For example, serials 5 and -5 both give 6.
    ''' </summary>
    Public Function GetSerialNum() As Integer

        Dim SerialNum As Integer
        Dim SerialNumTmp As Integer
        Dim SerialResult As Integer

        Dim outRootpath As String
        Dim outvolumename As String
        Dim outmaxfnamelen As Integer

        Dim outFilename As String
        Dim outflag As Integer

        outvolumename = New String(CChar(Chr(0)), 256)
        outFilename = New String(CChar(Chr(0)), 256)
        outRootpath = "c:\"

        ' Only the serial-number output is used; the name buffers hold 256 characters and are
        ' passed with a length of 255.
        SerialNumTmp = GetVolumeInformation(outRootpath, outvolumename, 255, SerialNum, outmaxfnamelen, outflag, outFilename, 255)

        If SerialNumTmp = 0 Then
            SerialResult = 0
        Else
            If SerialNum < 0 Then
                SerialResult = -(SerialNum) + 1
            Else
                SerialResult = SerialNum + 1
            End If
        End If

        GetSerialNum = SerialResult

    End Function

    ''' <summary>
    ''' Inverts the numeric part of KeyConv. KeyConv writes serial + SUM + SECPASSED as reversed
    ''' digits into wSubmit; this function reads them back and subtracts the same SUM and SECPASSED,
    ''' leaving the serial when the key matches.
    ''' </summary>
    Public Function KeySerNumGet(ByRef wSubmit As String, ByRef wCompany As String, ByRef wTipoStr As String, ByRef wContemporary As String, ByRef wCUpath As String, ByRef MobileUsers As Integer) As Integer

        Dim Ctr2 As Integer
        Dim Ctr As Short
        Dim cINTv As Short
        Dim LenIn As Short
        Dim SUM As Integer
        Dim KeyNum As Double
        Dim HOURS As Integer
        Dim MINUTES As Integer
        Dim SECONDS As Integer
        Dim DECIMALPART As Integer
        Dim SECPASSED As Double
        Dim NewContemporary As String
        Dim InstallsApp As Integer
        Dim WorkStr As String

        Ctr2 = 0
        HOURS = 0
        MINUTES = 0
        SECONDS = 0
        DECIMALPART = 0
        InstallsApp = 0
        SECPASSED = 0

        ' wContemporary holds five 5-digit fields, and a 20-character value gets a zero fifth
        ' field. For example, fields 1, 2, 3, 4, 0 with MobileUsers 5 give 87+254+171+148+0+5 =
        ' 665.
        If Not String.IsNullOrEmpty(Trim(wContemporary)) Then
            If Len(Trim(wContemporary)) = 20 Then
                wContemporary = Trim(wContemporary) & "00000"
            End If
            Ctr2 = Mid(wContemporary, 1, 5)
            HOURS = Mid(wContemporary, 6, 5)
            MINUTES = Mid(wContemporary, 11, 5)
            SECONDS = Mid(wContemporary, 16, 5)
            DECIMALPART = Mid(wContemporary, 21, 5)
            InstallsApp = MobileUsers
            SECPASSED = (Ctr2 * 87 + HOURS * 127 + MINUTES * 57 + SECONDS * 37 + DECIMALPART * 107 + InstallsApp)
        End If

        WorkStr = wSubmit
        LenIn = Len(WorkStr)
        NewContemporary = ""
        ' All characters but the final 8 are read one by one, and in the final 8 only every other
        ' character is read, because each of the last four digits carries a filler letter. For
        ' KeyNum 123456 the text is 10 characters: positions 1–2 give 6 and 5, positions 3, 5, 7
        ' and 9 give 4, 3, 2 and 1, and prepending each digit restores "123456".
        For Ctr = 1 To LenIn - 8
            cINTv = InStr(k_d, Mid(WorkStr, Ctr, 1)) - 1
            NewContemporary = cINTv & NewContemporary
        Next Ctr

        For Ctr = LenIn - 8 + 1 To LenIn Step 2
            cINTv = InStr(k_d, Mid(WorkStr, Ctr, 1)) - 1
            NewContemporary = cINTv & NewContemporary
        Next Ctr

        KeyNum = Val(NewContemporary)

        SUM = 0
        ' Only the first 20 characters of wContemporary enter the sum, so the padding added above
        ' does not change it; the path is lower-cased so its letter case has no effect.
        WorkStr = Trim(wCompany) & Trim(wTipoStr) & Trim(VB.Left(wContemporary, 20)) & Trim(LCase(wCUpath))
        LenIn = Len(WorkStr)

        For Ctr = 1 To LenIn
            SUM = SUM + Asc(Mid(WorkStr, Ctr, 1))
        Next Ctr

        KeySerNumGet = CInt(KeyNum - SUM - SECPASSED)

    End Function

    ''' <summary>
    ''' Builds the expected key text for a serial. As a side effect it writes the reversed-digit
    ''' form of serial + SUM + SECPASSED into wSubmit, which KeySerNumGet reads back.
    ''' </summary>
    Public Function KeyConv(ByVal serialnum As Integer, ByRef wSubmit As String, ByVal wCompany As String, ByVal wTipoStr As String, ByVal wTipoInt As Short, ByVal wInstall As Short, ByVal wContemporary As String, ByVal wCUpath As String, ByRef WebUsers As Integer, ByRef MobileUsers As Integer) As String

        Dim Ctr2 As Integer
        Dim Ctr As Short
        Dim cINTv As Short
        Dim ToDECIMAL As String
        Dim LenIn As Short
        Dim SUM As Integer
        Dim KeyNum As Double
        Dim HOURS As Integer
        Dim MINUTES As Integer
        Dim SECONDS As Integer
        Dim DECIMALPART As Integer
        Dim SECPASSED As Double
        Dim NewContemporary As String
        Dim TempStr As String
        Dim InstallsApp As Integer
        Dim wTipoForKey As Short
        Dim TmpToEncrypt As Boolean
        Dim WorkStr As String

        Ctr2 = 0
        HOURS = 0
        MINUTES = 0
        SECONDS = 0
        DECIMALPART = 0
        InstallsApp = 0
        SECPASSED = 0

        If Not String.IsNullOrEmpty(Trim(wContemporary)) Then
            If Len(Trim(wContemporary)) = 20 Then
                wContemporary = Trim(wContemporary) & "00000"
            End If
            Ctr2 = Mid(wContemporary, 1, 5)
            HOURS = Mid(wContemporary, 6, 5)
            MINUTES = Mid(wContemporary, 11, 5)
            SECONDS = Mid(wContemporary, 16, 5)
            DECIMALPART = Mid(wContemporary, 21, 5)
            InstallsApp = MobileUsers
            SECPASSED = (Ctr2 * 87 + HOURS * 127 + MINUTES * 57 + SECONDS * 37 + DECIMALPART * 107 + InstallsApp)
        End If


        SUM = 0
        WorkStr = Trim(wCompany) & Trim(wTipoStr) & Trim(VB.Left(wContemporary, 20)) & Trim(LCase(wCUpath))
        LenIn = Len(WorkStr)

        For Ctr = 1 To LenIn
            SUM = SUM + Asc(Mid(WorkStr, Ctr, 1))
        Next Ctr

        ' Uses the same SUM and SECPASSED as KeySerNumGet, here added instead of subtracted.
        KeyNum = serialnum + SUM + SECPASSED
        wTipoForKey = wTipoInt + 1

        ' KeyNum becomes its decimal text, and the digit loops below convert each character with
        ' CShort.
        WorkStr = KeyNum

        LenIn = Len(WorkStr)
        TempStr = ""

        ' Digits are written last to first, and each of the first four digits of the number (Ctr
        ' below 5) is followed by Chr(65 + digit), so digit 2 adds "C".
        For Ctr = LenIn To 1 Step -1
            cINTv = CShort(Mid(WorkStr, Ctr, 1))
            TempStr = TempStr & Mid(k_d, cINTv + 1, 1)
            If Ctr < 5 Then
                TempStr = TempStr & Chr(65 + cINTv)
            End If
        Next Ctr

        wSubmit = TempStr

        ' aggiunta dell'installazione senza ottenere alcuna forzatura del clock
        KeyNum += CDbl((1420 * (wInstall)))

        ' From here KeyNum includes 1420 per install-type unit. This changes the checksum and the
        ' lengths below, but not wSubmit or the digit text in WorkStr, both of which were taken
        ' before the addition.
        TempStr = ""
        cINTv = 0

        ' Each digit becomes one k_b character, except digits 3 and 4, which become a k_c
        ' character followed by a k_b character.
        For Ctr = 1 To LenIn

            cINTv = CShort(Mid(WorkStr, Ctr, 1))
            If cINTv > 2 And cINTv < 5 Then
                TempStr = TempStr & Mid(k_c, cINTv + 1, 1)
                TempStr = TempStr & Mid(k_b, cINTv + 1, 1)
            Else
                TempStr = TempStr & Mid(k_b, cINTv + 1, 1)
            End If

        Next Ctr

        ' -----------------------------------------------
        '  Inserisce la codifica della azienda
        ' -----------------------------------------------

        TempStr = TempStr & VB6.Format(KeyNum Mod 77, "00") & Mid(wCompany, 3, 1)

        ' The text, now ending with KeyNum Mod 77 as two digits and the third company character,
        ' is shuffled by alternately taking the last and then the first character, so "ABCDE"
        ' becomes "EADBC".
        WorkStr = TempStr
        TempStr = ""

        LenIn = Len(WorkStr)

        TmpToEncrypt = False

        Do While Len(TempStr) < LenIn

            TmpToEncrypt = Not (TmpToEncrypt)
            If TmpToEncrypt = True Then
                TempStr = TempStr & VB.Right(WorkStr, 1)
                WorkStr = VB.Left(WorkStr, Len(WorkStr) - 1)
            Else
                TempStr = TempStr & VB.Left(WorkStr, 1)
                WorkStr = VB.Right(WorkStr, Len(WorkStr) - 1)
            End If

        Loop

        ' Rnd with a negative argument reseeds from that argument, so Rnd(-1), Rnd(-2) and so on
        ' return the same values on every run, and the prefix stays reproducible despite
        ' Randomize.
        VB.Randomize()

        ' The prefix has KeyNum Mod 5 + 1 characters, each with code 98 + Rnd*10 rounded, which
        ' gives the letters "b" to "l".
        LenIn = KeyNum Mod 5

        WorkStr = ""

        For Ctr = 1 To LenIn + 1
            WorkStr = WorkStr & Chr(CInt(98 + Rnd(-Ctr) * 10))
        Next Ctr

        TempStr = WorkStr & TempStr


        ' The type character, at position wTipoInt+1 of k_b, is inserted after the first KeyNum
        ' Mod 7 + 1 characters; for wTipoInt 10 or more Mid yields "" and nothing is inserted.
        LenIn = KeyNum Mod 7 + 1

        WorkStr = Mid(k_b, wTipoForKey, 1)

        TempStr = Left(TempStr, LenIn) & WorkStr & Mid(TempStr, LenIn + 1)


        ' Each nonzero digit of the five-digit web-user count, from units upward, adds a pair of
        ' letters chosen by that digit, and zeros add nothing. For example, 120 adds the pairs for
        ' 2 and then 1.
        If WebUsers > 0 Then
            NewContemporary = ""
            ToDECIMAL = VB6.Format(WebUsers, "00000")
            For Ctr = 5 To 1 Step -1
                If Val(Mid(ToDECIMAL, Ctr, 1)) > 0 Then
                    NewContemporary = NewContemporary & Mid("GykEsPaYUqb", Val(Mid(ToDECIMAL, Ctr, 1)), 1) & Mid("FDfhRhDsGbn", Val(Mid(ToDECIMAL, Ctr, 1)), 1)
                End If
            Next Ctr

            TempStr = TempStr & "|" & NewContemporary
        End If

        KeyConv = TempStr

    End Function

    ''' <summary>
    ''' With wCreateFile True it updates and rewrites the tracking file; otherwise it only reads it.
    ''' The file holds 256 Doubles, where element 6 stores a date and element 7 an install counter.
    ''' These are followed by 128 company-path entries used by the per-company types 4, 8, 9 and 10.
    ''' </summary>
    Public Sub KeyUninstallFile(ByRef wExistsFile As Boolean, ByRef wCreateFile As Boolean, ByRef wNewNumber As Integer, Optional ByRef wTipoInt As Short = 0, Optional ByRef wCUpath As String = "", Optional ByRef LetItRun As Boolean = False)

        Dim wFileHandle As Short
        Dim Num_Chiave_Installazioni(0 To 255) As Double
        Dim wPath As String
        Dim WindowsDir As String
        Dim Count As Short
        Dim ALLOWDb(0 To 127) As String
        Dim ItemNum As Short
        Dim Ctrl1 As Short

        For Count = 0 To UBound(ALLOWDb)
            ' Each entry starts as 256 spaces, which gives it a fixed width for reading and
            ' writing, and a blank entry marks a free slot.
            ALLOWDb(Count) = New String(CChar(Chr(32)), 256)
        Next Count

        WindowsDir = GetWinDir(True) & "\"

        wPath = WindowsDir & UninstallFileName

        wNewNumber = 0

        ' A missing file leaves wExistsFile False, wNewNumber 0 and LetItRun as passed.
        wExistsFile = Not String.IsNullOrEmpty(Dir(wPath))

        If wCreateFile Then

            ' Se il file di unistallazione esiste lo apro e faccio il get del numero di installazione gia presenti

            If wExistsFile Then

                wFileHandle = FreeFile()
                FileOpen(wFileHandle, wPath, OpenMode.Binary, OpenAccess.Read)
                FileGet(wFileHandle, Num_Chiave_Installazioni)
                FileGet(wFileHandle, ALLOWDb)
                FileClose(wFileHandle)

            End If


            ' For the per-company types, LetItRun True removes the matching path by blanking its
            ' slot; otherwise the path is stored in the matching slot or the first free one.
            If wTipoInt = 4 Or wTipoInt = 8 Or wTipoInt = 9 Or wTipoInt = 10 Then

                ItemNum = -1

                ' controllo su unica azienda
                For Ctrl1 = 0 To UBound(ALLOWDb)
                    If Trim(VB.LCase(wCUpath)) = Trim(VB.LCase(ALLOWDb(Ctrl1))) Then
                        ItemNum = Ctrl1
                        Exit For
                    End If
                Next Ctrl1

                If ItemNum = -1 And LetItRun = False Then

                    For Ctrl1 = 0 To UBound(ALLOWDb)
                        If (Trim(ALLOWDb(Ctrl1)) = "") Then
                            ItemNum = Ctrl1
                            Exit For
                        End If
                    Next Ctrl1

                End If

                If LetItRun Then
                    If ItemNum > -1 Then
                        ALLOWDb(ItemNum) = New String(CChar(Chr(32)), 256)
                    End If
                Else
                    ' With no match and no free slot, slot 0 is overwritten.
                    If ItemNum = -1 Then
                        ItemNum = 0
                    End If
                    ALLOWDb(ItemNum) = Trim(wCUpath)
                End If

                wNewNumber = 0

            Else

                ' Slot 6 receives the current date as an OLE Automation date rounded to a whole
                ' number by CLng. Slot 7 counts installs and is returned, starting at 1 for a new
                ' file.
                Num_Chiave_Installazioni(6) = CLng(VB.Now.ToOADate())

                Num_Chiave_Installazioni(7) = Num_Chiave_Installazioni(7) + 1

                wNewNumber = Num_Chiave_Installazioni(7)

            End If

            wFileHandle = FreeFile()
            ' The whole file is written back in the same order it is read.
            FileOpen(wFileHandle, wPath, OpenMode.Binary, OpenAccess.Write)
            FilePut(wFileHandle, Num_Chiave_Installazioni)
            FilePut(wFileHandle, ALLOWDb)
            FileClose(wFileHandle)

        Else


            ' Se il file di unistallazione esiste lo apro e verifico se ci sono installazioni
            If wExistsFile Then

                wFileHandle = FreeFile()
                FileOpen(wFileHandle, wPath, OpenMode.Binary, OpenAccess.Read)
                FileGet(wFileHandle, Num_Chiave_Installazioni)
                FileGet(wFileHandle, ALLOWDb)
                FileClose(wFileHandle)

                ' For the per-company types, LetItRun comes back True when the path is not in the
                ' table, and wExistsFile is its inverse.
                If wTipoInt = 4 Or wTipoInt = 8 Or wTipoInt = 9 Or wTipoInt = 10 Then

                    ' Se la chiave significa che posso installare verifico se posso entrare dall'azienda

                    LetItRun = True
                    For Ctrl1 = 0 To UBound(ALLOWDb)
                        If Trim(VB.LCase(wCUpath)) = Trim(VB.LCase(ALLOWDb(Ctrl1))) Then
                            LetItRun = False
                            Exit For
                        End If
                    Next Ctrl1

                    wExistsFile = Not LetItRun

                    wNewNumber = 0

                Else


                    ' For other types the counter is returned, and a zero counter reports no
                    ' record.
                    wNewNumber = Num_Chiave_Installazioni(7)
                    wExistsFile = Not (wNewNumber = 0)

                End If

            End If

        End If

    End Sub

End Module
