Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit

Public Class Form1Tests
    Implements IDisposable

    Const CurrentVersion As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion"
    Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ESInst.Tests")
    Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Shared ReadOnly WindowsName As Object
    Private ReadOnly Texts As New List(Of String)

    ' The run's registry is a temp copy of stubs/registry and its user a temp home, set before Mono's
    ' registry first reads them.
    Shared Sub New()
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        Dim home As String = Path.Combine(Root, "home")
        FileIO.FileSystem.CopyDirectory(Path.Combine(Bin, "registry"), Path.Combine(Root, "registry"))
        Directory.CreateDirectory(home)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"))
        Environment.SetEnvironmentVariable("HOME", home)
        ' Mono read HOME once at start, so its user registry in this process is pointed there too.
        GetType(Registry).Assembly.GetType("Microsoft.Win32.KeyHandler").GetField("user_store", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Path.Combine(home, ".mono", "registry"))
        WindowsName = Registry.GetValue(CurrentVersion, "ProductName", Nothing)
    End Sub

    ' Each test starts with the setup stand-in in ESTART beside the program, started from another folder.
    Public Sub New()
        FileIO.FileSystem.CopyFile(Path.Combine(Bin, "ESTARTsetup.exe"), Path.Combine(Bin, "ESTART", "ESTARTsetup.exe"), True)
        Environment.CurrentDirectory = Root
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.SetValue(CurrentVersion, "ProductName", WindowsName)
        Registry.ClassesRoot.DeleteSubKeyTree("CLSID", False)
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE", False)
    End Sub

    ' Starts the program through Form1.Main, clicks the button once the window is shown, answers each
    ' message box in turn (OK once the answers run out) and keeps its text. Returns whether the
    ' window was still open after the click.
    Private Function ShowAndClick(ByVal button As Button, ByVal ParamArray answers() As DialogResult) As Boolean
        Dim form As Form = button.FindForm()
        Dim pending As New Queue(Of DialogResult)(answers)
        Dim stillOpen As Boolean
        Dim answerer As New Timer With {.Interval = 50}
        AddHandler answerer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If box Is form OrElse box.DialogResult <> DialogResult.None Then Continue For
                    Texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                    box.DialogResult = If(pending.Count > 0, pending.Dequeue(), DialogResult.OK)
                Next
            End Sub
        AddHandler form.Shown,
            Sub()
                answerer.Start()
                form.BeginInvoke(Sub()
                                     button.PerformClick()
                                     stillOpen = form.Visible
                                     If stillOpen Then form.Close()
                                 End Sub)
            End Sub
        Form1.Main()
        answerer.Dispose()
        Return stillOpen
    End Function

    <Fact>
    Public Sub ExitButtonClosesTheWindow()
        Assert.False(ShowAndClick(My.Forms.Form1.btnCan))
        Assert.Empty(Texts)
    End Sub

    <Fact>
    Public Sub WindowShowsTheDescriptionFromTheResource()
        Dim resources As New ComponentModel.ComponentResourceManager(GetType(Form1))
        Assert.NotEmpty(resources.GetString("TextBox1.Text"))
        Assert.Equal(resources.GetString("TextBox1.Text"), My.Forms.Form1.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub InstallRunsTheSetupWithThePartnerValuesAndCloses()
        Assert.False(ShowAndClick(My.Forms.Form1.btnInst, DialogResult.Yes))
        Using myKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\OBRELIN INSIGHT\E START App")
            Assert.Equal("PARTNER_ID", myKey.GetValue("pc"))
            Assert.Equal("PARTNER_ID__soft", myKey.GetValue("tag"))
        End Using
        Assert.Equal(2, Texts.Count)
        Assert.Equal("E START アプリのインストールが終了しました", Texts(1))
    End Sub

    ' Each refusal shows its message last, leaves the window open and runs no setup.
    <Theory>
    <InlineData("Windows 8.1 Pro", "", "", DialogResult.OK, "OSはWindows 8.1 Pro。")>
    <InlineData(Nothing, "HKEY_CLASSES_ROOT\CLSID\{B83FC273-3522-4CC6-92EC-75CC86678DA4}", "", DialogResult.OK, "既にインストールされています")>
    <InlineData(Nothing, "HKEY_CLASSES_ROOT\CLSID\{2ACECADE-0BC7-4c6f-95CF-A221CC161B52}", "", DialogResult.OK, "既にインストールされています")>
    <InlineData(Nothing, "HKEY_CURRENT_USER\SOFTWARE\OBRELIN INSIGHT\E START App", "", DialogResult.OK, "既にインストールされています")>
    <InlineData(Nothing, "", "", DialogResult.No, "よろしいですか？")>
    <InlineData(Nothing, "", "ESTART", DialogResult.Yes, "Cannot find the specified file")>
    Public Sub InstallRefusalLeavesTheWindowOpenWithoutSetup(ByVal productName As String, ByVal presentKey As String, ByVal removedSetup As String, ByVal answer As DialogResult, ByVal message As String)
        If productName IsNot Nothing Then Registry.SetValue(CurrentVersion, "ProductName", productName)
        If presentKey <> "" Then Registry.SetValue(presentKey, "", "")
        If removedSetup <> "" Then Directory.Delete(Path.Combine(Bin, removedSetup), True)
        Assert.True(ShowAndClick(My.Forms.Form1.btnInst, answer))
        Assert.Contains(message, Texts.Last())
        Assert.Null(Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\OBRELIN INSIGHT\E START App", "pc", Nothing))
    End Sub

End Class
