' Jeder Test erzeugt clsActivate wie ein Aufrufer und bestätigt den Demo-Hinweis mit OK
Public Class clsActivateTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own GUID-named subkey,
    ''' and Dispose removes it again.
    ''' </summary>
    Private mSubkey As String = "Software\welrozoTests\" + Guid.NewGuid().ToString()
    ''' <summary>
    ''' The folder is only named here and not created, so no license file can exist in it.
    ''' </summary>
    Private mAppPath As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())

    ' Erzeugt clsActivate und drückt OK im offenen frmDemo
    Private Function ShowDemo() As clsActivate
        Dim demo As frmDemo = Nothing
        ' The clsActivate constructor shows frmDemo modally and blocks, but Idle still fires in
        ' the modal loop and clicks the AcceptButton; ToList takes a snapshot because closing the
        ' form changes OpenForms.
        Dim idle As EventHandler = Sub(s, e)
                                       For Each f As frmDemo In Application.OpenForms.OfType(Of frmDemo)().ToList()
                                           demo = f
                                           f.AcceptButton.PerformClick()
                                       Next
                                   End Sub
        AddHandler Application.Idle, idle
        Dim act As New clsActivate()
        ' The handler is removed after New returns, so it cannot close forms in later code.
        RemoveHandler Application.Idle, idle
        Assert.NotNull(demo)
        Return act
    End Function

    ' Wie ein Aufrufer: HKCU, eigener Subkey und temporärer AppPath
    Private Function NewActivate() As clsActivate
        Dim act As clsActivate = ShowDemo()
        act.RegHKEY = clsActivate.eRegHKeys.HKCU
        act.RegSubkey = mSubkey
        act.PgmShortcut = "Test"
        act.AppPath = mAppPath
        Return act
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing False avoids an exception for tests that never wrote to the subkey.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(mSubkey, False)
    End Sub

    <Fact>
    Public Sub NewShowsDemoNoticeAndSetsDefaults()
        Dim act As clsActivate = ShowDemo()
        ' These are the defaults, checked before NewActivate overrides RegHKEY.
        Assert.Equal(30.0, act.TrialTime)
        Assert.Equal(clsActivate.eRegHKeys.HKLM, act.RegHKEY)
    End Sub

    <Fact>
    Public Sub MakeActivationKeyGivesEightGroupsOfFivePerProductID()
        Dim act As clsActivate = NewActivate()
        Dim key As String = act.MakeActivationKey("ABCDE,12345")
        ' The key is eight comma-separated groups of five hex digits, it stays the same for equal
        ' input and changes when one digit changes.
        Assert.Matches("^([0-9A-F]{5},){7}[0-9A-F]{5}$", key)
        Assert.Equal(key, act.MakeActivationKey("ABCDE,12345"))
        Assert.NotEqual(key, act.MakeActivationKey("ABCDE,12346"))
    End Sub

    <Fact>
    Public Sub StartedTrialIsRunning()
        Dim act As clsActivate = NewActivate()
        act.SetExpiration()
        act.SetLastUse()
        Assert.True(act.IsTrial())
        Assert.InRange(CInt(act.GetRemainTime()), 29, 30)
        Assert.InRange(CDate(act.GetExpirationDate()), Now.AddDays(30).AddMinutes(-1), Now.AddDays(30))
        Assert.InRange(CDate(act.GetLastUseDate()), Now.AddMinutes(-1), Now)
    End Sub

    <Fact>
    Public Sub IsTrialFalseWhenNothingStoredOrExpired()
        Dim act As clsActivate = NewActivate()
        Assert.False(act.IsTrial())
        ' A negative trial time puts the expiration date in the past, so IsTrial is False even
        ' right after SetLastUse.
        act.TrialTime = -1
        act.SetExpiration()
        act.SetLastUse()
        Assert.False(act.IsTrial())
    End Sub

    <Fact>
    Public Sub NoLicenseFileReadsNothing()
        Dim act As clsActivate = NewActivate()
        Assert.False(act.ReadLicenseFile())
        Assert.Equal("", act.ReadProductID())
        Assert.Equal("", act.ReadActivationKey())
    End Sub
End Class
