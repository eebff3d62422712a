' Declares the KERNEL32 INI-file functions, holds the settings that frmMain's Sub_GetIni fills in,
' and provides two helpers: one for the executable's directory and one that appends timestamped
' Shift_JIS lines to the log file.
Imports System.Runtime.InteropServices

Module Module1
    'APIの宣言。
    Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" _
        (ByVal lpAppName As String, _
         ByVal lpKeyName As String, ByVal lpString As String, _
         ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Auto picks the ANSI or Unicode entry point. The value read is written into the
    ''' StringBuilder, and nSize gives its capacity.
    ''' </summary>
    Declare Auto Function GetPrivateProfileString Lib "KERNEL32.DLL" _
        (ByVal lpAppName As String, _
         ByVal lpKeyName As String, ByVal lpDefault As String, _
         ByVal lpReturnedString As System.Text.StringBuilder, _
         ByVal nSize As Integer, _
         ByVal lpFileName As String) As Integer
    Declare Auto Function GetPrivateProfileInt Lib "KERNEL32.DLL" _
         (ByVal lpAppName As String, _
         ByVal lpKeyName As String, _
         ByVal nDefault As Integer, _
         ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Every INI read reuses this one buffer. Each call overwrites the previous value, so it must
    ''' be copied out with ToString before the next read.
    ''' </summary>
    Public strBuffer As New System.Text.StringBuilder() 'GetPrivateProfileString用のバッファ

    Public Const C_INI As String = "FileSizeCheck.ini"
    Public Const C_PRGNAME As String = "ファイルサイズチェック"
    Public Const C_VER As String = "1.0"

    'セクション
    Public Const C_CMN As String = "common"
    Public Const C_FILE As String = "file"

    ''' <summary>
    ''' These fields are set by Sub_GetIni. Everything else reads them and expects Sub_GetIni to
    ''' have run first.
    ''' </summary>
    Public pstrIniFull As String
    Public pstrPC As String
    Public pstrFileCheck As String
    Public pstrFileLog As String
    Public plngLimitSize As Long
    ''' <summary>
    ''' Only the value 1 turns on renaming. Any other number means the file size is only checked.
    ''' </summary>
    Public plngRenameFlg As Long
    Public pstrTitle As String

    '*********************************************************************
    ' アプリケーションのパスを取得
    '*********************************************************************
    Public Function GetAppPath() As String
        Return System.IO.Path.GetDirectoryName( _
            System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    '*********************************************************************
    ' ログファイル出力
    '*********************************************************************
    Public Sub Sub_LogOut(ByVal strMsg As String)
        ' pstrFileLog must already be set by Sub_GetIni, or AppendAllText gets no path and throws.
        ' AppendAllText creates the file if it is missing.
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")

        Dim strLine As String
        ' Each line is year/month/day, time with milliseconds, a tab, the message and CRLF, so
        ' entries stay one per line in order.
        strLine = Now.ToString("yyyy/MM/dd HH:mm:ss.fff") & vbTab & _
                  strMsg & vbCrLf

        System.IO.File.AppendAllText(pstrFileLog, strLine, enc)
    End Sub

End Module
