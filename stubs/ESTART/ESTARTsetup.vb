' Stand-in for the outside setup program that the launcher starts from its ESTART folder. It does
' only the part of installing that the launcher can see: it creates the HKCU key that
' Form1.regNotExist checks as keyPath3 and keeps in it each /name=value argument it was given.
Imports Microsoft.Win32

Module ESTARTsetup

    Function Main(ByVal args() As String) As Integer
        Dim myKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\OBRELIN INSIGHT\E START App")
        For Each arg As String In args
            Dim pair() As String = arg.TrimStart("/"c).Split("="c)
            If pair.Length = 2 Then myKey.SetValue(pair(0), pair(1))
        Next
        myKey.Close()
        Return 0
    End Function

End Module
