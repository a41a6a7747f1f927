' Beispiel: der Teil eines aufrufenden Programms (sonst ctrlActivate)
Module Example

    Private Const LicFile As String = "Example.lic"
    Private Const Shortcut As String = "Example"
    Private Const Subkey As String = "Software\welrozo\Example"
    Private Const Master As String = "ExampleMasterKey"

    Sub Main(ByVal args() As String)
        Dim act As New clsActivate()   ' zeigt den Demo-Hinweis, OK schließt ihn
        ' AppPath takes the current working directory, not the executable's folder, so the result
        ' depends on where the program is started.
        act.AppPath = CurDir()
        act.LicFileName = LicFile
        act.PgmShortcut = Shortcut
        act.RegHKEY = clsActivate.eRegHKeys.HKCU
        act.RegSubkey = Subkey
        act.MasterKey = Master

        ' The trial is set up and reported only when ReadLicenseFile returns False.
        If Not act.ReadLicenseFile() Then
            ' Trial beim ersten Start beginnen, dann diese Benutzung vermerken
            If act.GetExpirationDate() = "" Then act.SetExpiration()
            act.SetLastUse()
            Console.WriteLine("IsTrial: " & act.IsTrial())
            Console.WriteLine("GetExpirationDate: " & act.GetExpirationDate())
            Console.WriteLine("GetLastUseDate: " & act.GetLastUseDate())
            Console.WriteLine("GetRemainTime: " & act.GetRemainTime())
        End If
        ' The first command-line argument is passed as the product ID, and the key is printed
        ' whether or not a license file was read.
        If args.Length > 0 Then Console.WriteLine("MakeActivationKey: " & act.MakeActivationKey(args(0)))
    End Sub

End Module
