' Holds the program's shared pieces: the startup entry point, one application-wide データベース
' instance, a helper for reading nullable database values and a placeholder filler for SQL text
' templates. The データベース constructor loads connection and search settings from the SQLTool registry
' area. ConnectionString builds a connection string either from explicit arguments or from those
' loaded fields.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices
Namespace main
Public Module modMain
    ''' <summary>
    ''' Created on first use of the module, so the registry settings are read at that point.
    ''' </summary>
    Public DB As New データベース

    Public Sub Main()
        Application.Run(New frmMain)
    End Sub

    ''' <summary>
    ''' Returns objDef for DBNull; otherwise, with no format, returns the value as is, trimming
    ''' strings when blnTrim is set; with a format, returns Format's text without trimming, e.g. "
    ''' ab " becomes "ab" only on the unformatted path.
    ''' </summary>
    Public Function GetDbNull(ByRef objData As Object, ByVal objDef As Object, Optional ByVal strFMT As String = "", Optional ByVal blnTrim As Boolean = True) As Object
        If IsDBNull(objData) Then
            GetDbNull = objDef
        ElseIf strFMT = "" Then
            If TypeOf objData Is String And blnTrim Then
                GetDbNull = Trim(CStr(objData))
            Else
                GetDbNull = objData
            End If
        Else
            GetDbNull = Format(objData, strFMT)
        End If
    End Function

    ''' <summary>
    ''' Fills placeholders in a template, e.g. "{FIELD}{TAB}{TYPE}{CHARSIZE}" with name, nvarchar,
    ''' 50 gives "name", tab, "nvarchar(50)", while int with 4 gives "name", tab, "int". {TABLE},
    ''' {SP} and {VIEW} all receive strTBL.
    ''' </summary>
    Public Function 置換(ByVal strFmt As String, ByVal strTBL As String, ByVal strFLD As String, ByVal strTYP As String, ByVal strFLDSIZE As String) As String
        Dim strBuf As String
        strBuf = strFmt
        strBuf = Replace(strBuf, "{TABLE}", strTBL)
        strBuf = Replace(strBuf, "{SP}", strTBL)
        strBuf = Replace(strBuf, "{VIEW}", strTBL)
        strBuf = Replace(strBuf, "{FIELD}", strFLD)
        strBuf = Replace(strBuf, "{TYPE}", strTYP)
        strBuf = Replace(strBuf, "{SIZE}", strFLDSIZE)
        strBuf = Replace(strBuf, "{TAB}", vbTab)
        ' Only the four character types get a "(size)" suffix; for every other type the token is
        ' removed.
        Select Case strTYP
            Case "nvarchar", "varchar", "char", "nchar"
                strBuf = Replace(strBuf, "{CHARSIZE()}", "(" & strFLDSIZE & ")")
            Case Else
                strBuf = Replace(strBuf, "{CHARSIZE()}", "")
        End Select
        Select Case strTYP
            Case "nvarchar", "varchar", "char", "nchar"
                strBuf = Replace(strBuf, "{CHARSIZE}", "(" & strFLDSIZE & ")")
            Case Else
                strBuf = Replace(strBuf, "{CHARSIZE}", "")
        End Select
        置換 = strBuf
    End Function
End Module
Public Class レジストリ
    ''' <summary>
    ''' The constructor of データベース uses the same strings as literals, so renaming a key here does not
    ''' change what it reads.
    ''' </summary>
    Public Const アプリケーション As String = "SQLTool"
    Public Const セッション As String = "接続"
    Public Const SQLServerキー As String = "SQLServer"
    Public Const 認証キー As String = "認証"
    Public Const ユーザーキー As String = "ユーザー"
    Public Const パスワードキー As String = "パスワード"
    Public Const フィールド検索キー As String = "フィールド検索"
    Public Const テーブル検索キー As String = "テーブル検索"
    Public Const ストアード検索キー As String = "ストアード検索"
    Public Const ビュー検索キー As String = "ビュー検索"
    Public Const 最終デバイス As String = "最終デバイス"
    Public Const 最終テーブル As String = "最終テーブル"
End Class
Public Class データベース
    Public Enum 認証
        none
        windows認証
        SQL認証
    End Enum

    Public ServerName As String
    Public 認証方法 As Integer
    Public ユーザー As String
    Public パスワード As String
    Public フィールド検索 As String
    Public テーブル検索 As String
    Public ストアード検索 As String
    Public ビュー検索 As String
    '
    Public Function ConnectionString(Optional ByVal inSQLServer As String = "", Optional ByVal in認証方法 As 認証 = 認証.none, Optional ByVal inユーザー As String = "", Optional ByVal inパスワード As String = "", Optional ByVal inDB As String = "master") As String
        ' An empty server name means "use the loaded settings", and then the passed
        ' authentication, user and password are replaced too. "(localhost)" is turned into
        ' "localhost" on both paths.
        If inSQLServer = "" Then
            inSQLServer = ServerName
            inSQLServer = IIf(inSQLServer = "(localhost)", "localhost", inSQLServer)
            in認証方法 = 認証方法
            inユーザー = ユーザー
            inパスワード = パスワード
        Else
            inSQLServer = IIf(inSQLServer = "(localhost)", "localhost", inSQLServer)
        End If
        ' With 認証.none the result is an empty string; Windows authentication sends no user or
        ' password.
        Select Case in認証方法
            Case 認証.none
                ConnectionString = ""
            Case 認証.windows認証
                ConnectionString = ""
                ConnectionString &= "SERVER=" & inSQLServer & ";"
                ConnectionString &= "Database=" & inDB & ";"
                ConnectionString &= "Trusted_Connection=YES;"
            Case 認証.SQL認証
                ConnectionString = ""
                ConnectionString &= "SERVER=" & inSQLServer & ";"
                ConnectionString &= "Database=" & inDB & ";"
                ConnectionString &= "User ID=" & inユーザー & ";"
                ConnectionString &= "password=" & inパスワード & ";"
        End Select
    End Function
    Public Sub New()
        ' Missing settings fall back to "(localhost)", no authentication and user "sa".
        ServerName = GetSetting("SQLTool", "接続", "SQLServer", "(localhost)")
        認証方法 = CInt(GetSetting("SQLTool", "接続", "認証", CStr(認証.none)))
        ユーザー = GetSetting("SQLTool", "接続", "ユーザー", "sa")
        ' The password is saved encrypted by frmLOGIN; none saved, or one that does not decrypt, gives "".
        Try
            パスワード = Text.Encoding.UTF8.GetString(Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(GetSetting("SQLTool", "接続", "パスワード", "")), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser))
        Catch
            パスワード = ""
        End Try
        フィールド検索 = GetSetting("SQLTool", "接続", "フィールド検索", "")
        テーブル検索 = GetSetting("SQLTool", "接続", "テーブル検索", "")
        ストアード検索 = GetSetting("SQLTool", "接続", "ストアード検索", "")
        ビュー検索 = GetSetting("SQLTool", "接続", "ビュー検索", "")
    End Sub
End Class
End Namespace
