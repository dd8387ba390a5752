' Runs an installer launcher form that starts a setup program only after several checks pass, in a
' fixed order. The install button first reads the Windows product name from the registry and
' requires Windows 10 or 11. It then probes three registry keys, and any one that exists means the
' app is already installed. Next it asks for a Yes/No confirmation. On Yes it runs the setup
' executable from an ESTART subfolder, waits for it to finish, reports completion and exits. The
' cancel button simply exits.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Runtime.InteropServices
Imports Microsoft.Win32


Public Class Form1
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)
    Private Declare Function RegOpenKeyEx _
        Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Long, _
                                                  ByVal lpSubKey As String, _
                                                  ByVal ulOptions As Long, _
                                                  ByVal samDesired As Long, _
                                                  ByVal phkResult As Long) _
                                          As Long

    Private Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Long) As Long
    Private Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Long, _
                                                ByVal lpValueName As String, _
                                                ByVal lpReserved As Long, _
                                                ByVal lpType As Long, _
                                                ByVal lpData As Long, _
                                                ByVal lpcbData As Long) _
                                                As Long

    ' プロセスの既定のルートキー
    Private Const HKEY_CLASSES_ROOT As Integer = &H80000000
    Private Const HKEY_CURRENT_CONFIG As Integer = &H80000005
    Private Const HKEY_CURRENT_USER As Integer = &H80000001
    Private Const HKEY_DYN_DATA As Integer = &H80000006
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Private Const HKEY_USERS As Integer = &H80000003
    Private Const HKEY_PERFORMANCE_DATA As Integer = &H80000004

    ' プロセスのレジストリキータイプ
    Private Const REG_NONE As Integer = 0
    Private Const REG_SZ As Integer = 1
    Private Const REG_EXPAND_SZ As Integer = 2
    Private Const REG_BINARY As Integer = 3
    Private Const REG_DWORD As Integer = 4
    Private Const REG_DWORD_LITTLE_ENDIAN As Integer = 4
    Private Const REG_DWORD_BIG_ENDIAN As Integer = 5
    Private Const REG_LINK As Integer = 6
    Private Const REG_MULTI_SZ As Integer = 7

    Private Const SYNCHRONIZE As Integer = &H100000
    Private Const READ_CONTROL As Integer = &H20000
    Private Const STANDARD_RIGHTS_READ As Integer = &H20000
    Private Const STANDARD_RIGHTS_WRITE As Integer = &H20000
    Private Const STANDARD_RIGHTS_ALL As Integer = &H1F0000

    Private Const KEY_CREATE_LINK As Integer = &H20
    Private Const KEY_CREATE_SUB_KEY As Integer = &H4
    Private Const KEY_ENUMERATE_SUB_KEYS As Integer = &H8
    Private Const KEY_NOTIFY As Integer = &H10
    Private Const KEY_QUERY_VALUE As Integer = &H1
    Private Const KEY_SET_VALUE As Integer = &H2
    Private Const KEY_WRITE As Integer = &H20006
    Private Const KEY_READ As Integer = &H20019
    Private Const KEY_ALL_ACCESS As Integer = &HF003F
    Private Const KEY_EXECUTE As Integer = &H20019

    Private Const ERROR_SUCCESS As Long = 0

    ''' <summary>
    ''' Starts the message loop on the form's default instance, so the form lives until
    ''' Application.Exit is called or the window closes.
    ''' </summary>
    Shared Sub Main()
        Application.Run(Form1)
    End Sub

    ''' <summary>
    ''' Returns True only when none of the three keys can be opened. The first key that opens is
    ''' closed at once and the function returns False without checking the rest. Any exception while
    ''' opening a key is swallowed and treated as that key being absent, so the next probe still
    ''' runs. Two keys are looked up under the classes root and one read-only under the current
    ''' user.
    ''' </summary>
    Private Function regNotExist() As Boolean

        Dim keyPath As String = "CLSID\{B83FC273-3522-4CC6-92EC-75CC86678DA4}"
        Dim keyPath2 As String = "CLSID\{2ACECADE-0BC7-4c6f-95CF-A221CC161B52}"
        Dim keyPath3 As String = "SOFTWARE\OBRELIN INSIGHT\E START App"

        Dim myKey As RegistryKey

        Try
            myKey = Registry.ClassesRoot.OpenSubKey(keyPath)
            If (Not IsNothing(myKey)) Then
                myKey.Close()
                myKey = Nothing
                Return False
            End If

        Catch ex As Exception
            myKey = Nothing
        End Try

        Try
            myKey = Registry.ClassesRoot.OpenSubKey(keyPath2)
            If (Not IsNothing(myKey)) Then
                myKey.Close()
                myKey = Nothing
                Return False
            End If

        Catch ex As Exception
            myKey = Nothing
        End Try

        Try
            myKey = Registry.CurrentUser.OpenSubKey(keyPath3, False)
            If (Not IsNothing(myKey)) Then
                myKey.Close()
                myKey = Nothing
                Return False
            End If

        Catch ex As Exception
            myKey = Nothing
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Returns the ProductName string, or "NG" when the key is missing, the value is absent or any
    ''' exception occurs. The key is opened read-only. For example, a stored "Windows 10 Pro" comes
    ''' back unchanged.
    ''' </summary>
    Private Function OSCheck() As String

        Dim keyPath As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion"
        Dim keyValue As String = "NG"
        Dim myKey As RegistryKey

        Try
            myKey = Registry.LocalMachine.OpenSubKey(keyPath, False)
            If (myKey Is Nothing) Then
                Return "NG"
            End If
            ' DirectCast throws if the value is not a string; the Catch turns that into "NG" as
            ' well.
            keyValue = DirectCast(myKey.GetValue("ProductName", "NG"), String)
            myKey.Close()

        Catch ex As Exception
            myKey = Nothing
            Return "NG"

        End Try

        Return keyValue

    End Function

    Dim OSName As String

    ''' <summary>
    ''' The checks run in order (OS, then existing install, then user confirmation), and each
    ''' failure shows its own message and leaves the form open.
    ''' </summary>
    Private Sub btnInst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInst.Click

        Dim OSName As String
        Dim p As New System.Diagnostics.Process
        Dim osSupported As Boolean

        Try
            OSName = OSCheck()
            ' ProductName must begin with "Windows 10" or "Windows 11", e.g. "Windows 10 Pro" passes.
            If OSName.StartsWith("Windows 10") Or OSName.StartsWith("Windows 11") Then
                osSupported = True
            Else
                osSupported = False
            End If

        Catch ex As Exception
            MsgBox("OSチェックエラー : " + ex.ToString, MsgBoxStyle.OkOnly, "E START アプリ")
            Exit Sub
        End Try

        ' A product name of "NG" fails both prefix tests, so an unreadable name ends here and the
        ' message shows "NG" as the OS.
        If (osSupported = False) Then
            MsgBox("OSは" + OSName + "。ウインドウズ１０　または　ウインドウズ１１でのみインストールが可能です", MsgBoxStyle.OkOnly, "E START アプリ")
            Exit Sub
        End If

        ' Runs only on a supported OS, so the already-installed message never hides the OS
        ' message.
        If (regNotExist() = False) Then
            MsgBox("E START アプリは既にインストールされています", MsgBoxStyle.OkOnly, "E START アプリ")
            Exit Sub
        End If

        ' Only a Yes answer starts the setup; No falls through to Exit Sub with nothing changed.
        If (MsgBox("E START アプリをインストールします。よろしいですか？" + vbNewLine + vbNewLine + _
                   "　E START アプリは、毎日のインターネット利用をカンタン、便利にしてくれる機能を提供する無料サービスです｡ " + vbNewLine + _
                   "検索の切替や人気サイトへのリンク､お住まいの地域の天気予報情報など､目的の情報やウェブサイトに素早くアクセスすることが出来ます｡" + vbNewLine + _
                   "今回ご案内する E START アプリは、Internet Explorer が表示しているウェブサイトに、関連した情報や機能を追加したり､検索サイトで検索した際に、ブラウザの下部に表示される検索アシストバー( 同時検索タブ )により、一回の入力で､ジャンル別の比較が簡単にできるようになります｡ " + vbNewLine + _
                   "E START アプリをインストールして、これらの機能を体験してください。" + vbNewLine + _
                   "インストールもアップデートも無料であり､ユーザー登録などの手続きも必要ありません｡" + vbNewLine + _
                   "E START アプリを利用したサービスの詳細は、以下のリンクを参照してください。" + vbNewLine + _
                   "https://service.portal.example/app/qa.html" + vbNewLine + _
                   "また､インストールする前には､必ず､以下の利用規約を参照してください｡" + vbNewLine + _
                   "https://www.vendor.example/agreement", MsgBoxStyle.YesNo, "E START アプリ") = Microsoft.VisualBasic.MsgBoxResult.Yes) Then
            Try

                ' The path is built from the executable's folder, not the current working
                ' directory, so the setup must sit in an ESTART subfolder beside the launcher.
                p.StartInfo.FileName = My.Application.Info.DirectoryPath + "\ESTART\ESTARTsetup.exe"
                ' These arguments are passed to the setup program exactly as written.
                p.StartInfo.Arguments = "/VERYSILENT /pc=PARTNER_ID /tag=PARTNER_ID__soft"
                p.Start()
                ' Blocks the UI thread until setup ends, so the completion message cannot appear
                ' while setup is still running. It is shown whatever exit code setup returns.
                p.WaitForExit()

            Catch ex As Exception
                ' Start throws if, for example, the setup file is missing. The process is then
                ' disposed and the form stays open so the user can try again.
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, "E START アプリ")
                p.Dispose()
                p = Nothing
                Exit Sub
            End Try
            ' Disposal happens here on the success path, matching the Catch path, before the final
            ' message and shutdown.
            p.Dispose()
            p = Nothing
            MsgBox("E START アプリのインストールが終了しました", MsgBoxStyle.OkOnly, "E START アプリ")
            Application.Exit()
        Else
            Exit Sub
        End If

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub
    ''' <summary>
    ''' Closes the application without running any check or installing anything.
    ''' </summary>
    Private Sub btnCan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCan.Click
        Application.Exit()
    End Sub
End Class
