Imports Microsoft.Win32

Public Class LicenseManagerTests

    <Fact>
    Public Sub ANewTrialHasThirtyDaysLeftAndAnOlderOneHasExpired()
        Dim trialFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringTable.StringAt430())
        Dim aside As String = trialFolder & ".aside"
        Dim existed As Boolean = Directory.Exists(trialFolder)
        ' The existing trial folder is moved aside so the test starts with none. The assertions
        ' below expect the first call to create it.
        If existed Then Directory.Move(trialFolder, aside)
        Try
            Assert.Equal(30, LicenseManager.GetTrialDaysRemaining())
            Assert.True(LicenseManager.IsTrialActive())
            ' Backdating the folder's last write time by 40 days, past the 30, must end the trial
            ' and make the remaining count negative.
            Directory.SetLastWriteTime(trialFolder, DateTime.Now.AddDays(-40))
            Assert.False(LicenseManager.IsTrialActive())
            Assert.True(LicenseManager.GetTrialDaysRemaining() < 0)
        Finally
            ' The folder is deleted without a check because the calls above must have created it.
            ' The folder that was moved aside is then restored.
            Directory.Delete(trialFolder)
            If existed Then Directory.Move(aside, trialFolder)
        End Try
    End Sub

    ''' <summary>
    ''' The machine code is worked out once a run, so this is the one test that asks for it.
    ''' </summary>
    <Fact>
    Public Sub TheMachineCodeIsTheStartOfTheMachineGuidAndAKeyBoundToAnotherIsRefused()
        Dim added As Boolean
        ' CreateSubKey opens the key for writing, creating it if needed. Writing under
        ' LocalMachine needs administrator rights.
        Using cryptography As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Cryptography")
            added = cryptography.GetValue("MachineGuid") Is Nothing
            If added Then cryptography.SetValue("MachineGuid", Guid.NewGuid().ToString())
            Try
                ' The expected machine code is the first six characters of MachineGuid.
                Assert.Equal(cryptography.GetValue("MachineGuid").ToString().Substring(0, 6), LicenseManager.GetMachineCode())
                ' ZZZZZZ is six characters long like the machine code, but Z is not a hex digit,
                ' so it can never equal the start of a GUID.
                Assert.False(LicenseManager.ValidateKey(SignedKey("0299" & New String("X"c, 16) & "/ZZZZZZ\")))
            Finally
                ' The value is removed only if this test added it.
                If added Then cryptography.DeleteValue("MachineGuid")
            End Try
        End Using
    End Sub

    ''' <summary>A key of the right length whose first 110 characters start with the given text, signed with zeros.</summary>
    Private Shared Function SignedKey(ByVal start As String) As String
        ' A 64-byte array encodes as 88 Base64 characters, so each key built here is 110 + 88 =
        ' 198 characters long.
        Return start.PadRight(110, "X"c) & Convert.ToBase64String(New Byte(63) {})
    End Function

    <Fact>
    Public Sub EmptyShortOldAndBadlySignedKeysAreRefused()
        ' The five keys are the empty, short, old and badly signed cases that the test's name
        ' lists.
        For Each key As String In {"", "0299" & New String("X"c, 16) & "/", SignedKey("0399"), SignedKey("0200"), SignedKey("0299" & New String("X"c, 16) & "/")}
            Assert.False(LicenseManager.ValidateKey(key))
            ' Each key is also set as the shared current key, so ValidateKey and IsCurrentKeyValid
            ' must both refuse it. The last key stays set after the test.
            LicenseManager.LicenseKey = key
            Assert.False(LicenseManager.IsCurrentKeyValid)
        Next
    End Sub
End Class
