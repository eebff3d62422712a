''' <summary>
''' A form that does one size check and then ends the process. Load reads the INI into the Module1
''' fields and logs a start line. It then starts a 100 ms timer, and the first tick does the real
''' work. That tick logs the limit and the current size of the configured file. When the rename flag
''' is 1 and the size has reached the limit, it moves the file to a timestamped backup name.
''' Sub_GetIni has to run before any logging, because the log path comes from the INI file.
''' </summary>
Public Class frmMain

    '*********************************************************************
    'frmMain_Load
    ' 初期処理
    '*********************************************************************
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Iniファイル対応
        lblMsg.Text = "初期処理中..."
        ' This must come before Sub_LogOut because it sets pstrFileLog. It also ends the program
        ' if the INI file is missing.
        Sub_GetIni()

        lblMsg.Text = "処理中..."

        'ログ出力
        Sub_LogOut("開始 ----------------------------------------------------------------------")

        '位置調整
        Me.Top = 5
        Me.Left = 5

        'Timer開始
        Timer1.Interval = 100   'msec
        ' The check runs in the Tick handler, after Load has returned.
        Timer1.Enabled = True

    End Sub

    '*********************************************************************
    'Sub_GetIni
    '   iniファイル取り込み
    '*********************************************************************
    Public Sub Sub_GetIni()
        Dim strSec, strKey, strPath, strKeyData As String
        Dim lngRet As Integer

        ' This capacity is passed as nSize on every read, so longer INI values are cut short to
        ' fit the buffer.
        strBuffer.Capacity = 1024

        'Iniファイル対応
        strPath = GetAppPath()
        pstrIniFull = strPath & "\" & C_INI
        ' With no INI file, the user is warned and End stops the program at once, before any log
        ' path exists.
        If System.IO.File.Exists(pstrIniFull) = False Then
            'Iniファイルが存在しない場合
            strKeyData = "iniファイルがありません。作成してください。" & vbCrLf & pstrIniFull
            MessageBox.Show(strKeyData, C_PRGNAME, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End
        End If

        '----------------------------------------------------------------------
        'common
        strSec = C_CMN

        strKey = "logfile"
        lngRet = GetPrivateProfileString(strSec, strKey, "", strBuffer, strBuffer.Capacity, pstrIniFull)
        ' The log file name is taken relative to the executable's folder. An empty value leaves
        ' just the folder path plus a backslash.
        pstrFileLog = strPath & "\" & strBuffer.ToString

        strKey = "rename"
        lngRet = GetPrivateProfileString(strSec, strKey, "", strBuffer, strBuffer.Capacity, pstrIniFull)
        ' The default is an empty string, so a missing or non-numeric rename key makes Long.Parse
        ' throw here.
        plngRenameFlg = Long.Parse(strBuffer.ToString)

        strKey = "title"
        lngRet = GetPrivateProfileString(strSec, strKey, "", strBuffer, strBuffer.Capacity, pstrIniFull)
        pstrTitle = strBuffer.ToString

        '----------------------------------------------------------------------
        'file
        strSec = C_FILE

        strKey = "checkfile"
        lngRet = GetPrivateProfileString(strSec, strKey, "", strBuffer, strBuffer.Capacity, pstrIniFull)
        ' The check path is used exactly as written. A relative path resolves against the current
        ' directory, not the executable's folder.
        pstrFileCheck = strBuffer.ToString

        strKey = "limitsize"
        lngRet = GetPrivateProfileString(strSec, strKey, "", strBuffer, strBuffer.Capacity, pstrIniFull)
        ' Like rename, a missing or non-numeric limitsize makes Long.Parse throw.
        plngLimitSize = Long.Parse(strBuffer.ToString)

    End Sub

    '*********************************************************************
    ' ファイルサイズ取得
    '*********************************************************************
    Public Function Fnc_GetFileSize(ByVal strFile As String) As Long
        Dim cFileInfo As System.IO.FileInfo
        Dim lngSize As Long

        cFileInfo = New System.IO.FileInfo(strFile)
        ' Length throws if the file does not exist, so the caller checks for it with File.Exists
        ' first.
        lngSize = cFileInfo.Length

        Return lngSize
    End Function

    '*********************************************************************
    'Timer1_Tick
    ' 処理開始
    '*********************************************************************
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim lngSize As Long
        Dim strSize, strCnvSize As String
        Dim strExt, strFile As String

        ' The timer is switched off first so this handler runs only once.
        Timer1.Enabled = False
        lblMsg.Text = "サイズチェック中..."

        'ログ出力
        Sub_LogOut(C_PRGNAME & " (Ver " & C_VER & ") - " & pstrTitle)

        'チェックファイル
        Sub_LogOut(pstrFileCheck)

        'リミットサイズ
        strSize = plngLimitSize.ToString("#,0").PadLeft(17)
        strCnvSize = Fnc_ChangeByte(plngLimitSize).PadLeft(9)
        Sub_LogOut("リミットファイルサイズ：" & strSize & " byte (" & strCnvSize & ")")

        '存在チェック
        If System.IO.File.Exists(pstrFileCheck) = False Then
            '無ければ終了
            Sub_LogOut("チェックするファイルがありません。")
            Sub_LogOut("終了")

            lblMsg.Text = "終了"
            ' Close alone would leave the rest of the handler running, so End follows to stop the
            ' program.
            Me.Close()

            End
        End If

        'ファイルサイズ取得
        lngSize = Fnc_GetFileSize(pstrFileCheck)

        'ログ出力
        strSize = lngSize.ToString("#,0").PadLeft(17)
        strCnvSize = Fnc_ChangeByte(lngSize).PadLeft(9)
        Sub_LogOut("現在のファイルサイズ  ：" & strSize & " byte (" & strCnvSize & ")")

        'ファイルサイズ比較
        If plngRenameFlg = 1 Then
            ' The comparison is >=, so a file exactly at the limit is also renamed.
            If lngSize >= plngLimitSize Then
                '大きければリネーム
                Sub_LogOut("リネームします。")
                lblMsg.Text = "リネーム中..."

                strExt = System.IO.Path.GetExtension(pstrFileCheck)

                ' Example: for C:\logs\app.log the extension is .log, so the stem is C:\logs\app.
                ' The new name is C:\logs\app_BK followed by the 12-digit time and then .log. With
                ' no extension, the whole path is kept as the stem.
                strFile = pstrFileCheck.Substring(0, pstrFileCheck.Length - strExt.Length)
                strFile = strFile & "_BK" & Now.ToString("yyMMddHHmmss") & strExt

                Sub_FileRename(pstrFileCheck, strFile)
            Else
                'リネームしない場合
                Sub_LogOut("リネームしない。")
            End If
        Else
            'サイズチェックのみ
            Sub_LogOut("サイズチェックのみ。")
        End If

        '終了
        Sub_LogOut("終了")
        lblMsg.Text = "終了"

        Me.Close()

        End
    End Sub

    '*********************************************************************
    'ファイル名変更
    '*********************************************************************
    Public Sub Sub_FileRename(ByVal strFrom As String, ByVal strTo As String)
        Try
            ' Move fails if the target already exists or the source is locked. The error is only
            ' logged and not rethrown, so the handler still logs its end.
            System.IO.File.Move(strFrom, strTo)
            Sub_LogOut(strTo)
        Catch ex As Exception
            Sub_LogOut("リネームできませんでした。")
            Sub_LogOut(ex.Message)
        Finally

        End Try
    End Sub

    '*********************************************************************
    'データサイズ変換
    '*********************************************************************
    Public Function Fnc_ChangeByte(ByVal lngSize As Long) As String
        ' Picks the largest unit whose threshold 1024^n the size reaches and divides by it.
        ' Example: 1536 is at least 1024 but below 1024^2, so it becomes 1.5 and then "1.50KB".
        ' 5,242,880 becomes "5.00MB".
        Dim strResult As String = ""
        Dim decBase As Decimal

        If lngSize >= 1024 ^ 4 Then
            '1TB以上の場合は変換
            decBase = lngSize / 1024 ^ 4
            strResult = decBase.ToString("0.00") & "TB"

        ElseIf lngSize >= 1024 ^ 3 Then
            '1GB以上の場合は変換
            decBase = lngSize / 1024 ^ 3
            strResult = decBase.ToString("0.00") & "GB"

        ElseIf lngSize >= 1024 ^ 2 Then
            '1MB以上の場合は変換
            decBase = lngSize / 1024 ^ 2
            strResult = decBase.ToString("0.00") & "MB"

        ElseIf lngSize >= 1024 ^ 1 Then
            '1KB以上の場合は変換
            decBase = lngSize / 1024 ^ 1
            strResult = decBase.ToString("0.00") & "KB"

        Else
            'KB以下
            decBase = lngSize
            ' Sizes below 1024, including zero and negatives, are shown as whole bytes, for
            ' example "1023B".
            strResult = decBase.ToString("0") & "B"
        End If

        Return strResult
    End Function


End Class
