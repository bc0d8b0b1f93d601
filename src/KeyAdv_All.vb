Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
''' <summary>
''' Provides the licence-type labels and codes, two small formatting helpers, and the key-file
''' reader. GetParams splits the file named by KEY_00.KeyFileName into 200-character blocks, which
''' ChiaveIntSW then parses by fixed column positions. KeyFileName must therefore be set first,
''' which GetKeyFileName does. cmbTIPOparams returns the label set for each licence type.
''' </summary>
Public Module KeyAdv_All

    Public Structure cmbTIPOparamsType
        Dim Title As String
        Dim TitleInKey As String
        Dim TitleInMainForm As String
        Dim ItemData As Short
    End Structure

    ''' <summary>
    ''' Sets the text and enabled state and colours the background white when enabled or light gray
    ''' when disabled.
    ''' </summary>
    Public Sub SetSPN(ByRef SPN As Control, ByVal Text As String, ByVal Enabled As Boolean)

        SPN.Text = Text
        SPN.Enabled = Enabled

        If Enabled Then
            SPN.BackColor = System.Drawing.Color.White
        Else
            SPN.BackColor = System.Drawing.Color.LightGray
        End If

    End Sub

    ''' <summary>
    ''' Returns seven entries in which ItemData is the type code rather than the index; entries 4, 5
    ''' and 6 carry 5, 10 and 11.
    ''' </summary>
    Public Function cmbTIPOparams() As cmbTIPOparamsType()

        Dim resTipi(6) As cmbTIPOparamsType

        resTipi(0).Title = "Stand Alone / DEVELOPER"
        resTipi(0).TitleInKey = "Stand Alone / FULL"
        resTipi(0).TitleInMainForm = "Developer"
        resTipi(0).ItemData = 0

        resTipi(1).Title = "Stand Alone / POWER USER"
        resTipi(1).TitleInKey = "Stand Alone / USER"
        resTipi(1).TitleInMainForm = "Power User"
        resTipi(1).ItemData = 1

        resTipi(2).Title = "Stand Alone / LITE PLUS"
        resTipi(2).TitleInKey = resTipi(2).Title
        resTipi(2).TitleInMainForm = "Lite Plus"
        resTipi(2).ItemData = 2

        resTipi(3).Title = "Stand Alone / LITE"
        resTipi(3).TitleInKey = resTipi(3).Title
        resTipi(3).TitleInMainForm = "Lite"
        resTipi(3).ItemData = 3

        resTipi(4).Title = "Stand Alone / MSOffice"
        resTipi(4).TitleInKey = "Stand Alone / DYNABOARD"
        resTipi(4).TitleInMainForm = "MSOffice"
        resTipi(4).ItemData = 5

        resTipi(5).Title = "MASTER LICENSE"
        resTipi(5).TitleInKey = "CMS-MASTER LICENSE"
        resTipi(5).TitleInMainForm = "MASTER LICENSE"
        resTipi(5).ItemData = 10

        resTipi(6).Title = "Stand Alone / Mobile"
        resTipi(6).TitleInKey = "Stand Alone / DYNABOARD"
        resTipi(6).TitleInMainForm = "Mobile"
        resTipi(6).ItemData = 11

        cmbTIPOparams = resTipi

    End Function

    ''' <summary>
    ''' Pads with spaces or truncates to exactly wLen characters, so ("ab", 4) gives "ab  " and
    ''' ("abcdef", 4) gives "abcd".
    ''' </summary>
    Public Function FixedLenString(ByVal wStr As String, ByVal wLen As Integer) As String

        If wLen = 0 Then Return String.Empty

        wStr = wStr & New String(CChar(" "), wLen)

        FixedLenString = VB.Left(wStr, wLen)

    End Function

    Public Function GetParams() As String()

        Dim wHandleFile As Integer
        Dim WLenFile As Integer
        Dim wFileInternal As String
        Dim wLenaK As String
        Dim ak() As String
        Dim ctr As Short

        wHandleFile = FreeFile()
        FileOpen(wHandleFile, KeyFileName, OpenMode.Binary, OpenAccess.Read)

        WLenFile = CInt(LOF(wHandleFile))
        ' The buffer is sized to the file length so FileGet in binary mode reads the whole file
        ' into it.
        wFileInternal = New String(CChar(Chr(32)), WLenFile)

        FileGet(wHandleFile, wFileInternal)

        FileClose(wHandleFile)

        ReDim ak(7)

        ' Block n fills ak(n). The array always has eight elements, and any element without a
        ' block in the file stays Nothing.
        For ctr = 0 To (WLenFile / 200) - 1

            wLenaK = Mid(wFileInternal, ctr * 200 + 1, 200)

            ak(ctr) = wLenaK

        Next ctr

        GetParams = ak

    End Function


End Module
