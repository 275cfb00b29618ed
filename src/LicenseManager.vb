Imports System.Security.Cryptography, System.Net, System.Net.Sockets

Public NotInheritable Class LicenseManager
    ''' <summary>
    ''' Backing store for LicenseKey. IsCurrentKeyValid validates whatever string is held here.
    ''' </summary>
    Private Shared currentKey As String = "" ' Gets set at the load
    ''' <summary>
    ''' ValidateKey accepts a key only if its first two characters equal this value or "00".
    ''' </summary>
    Private Shared requiredVersion As String = "02" ' The minimum required version of the license

    ''' <summary>
    ''' ValidateKey creates this once, on the first valid key with an empty domain field. Once it
    ''' reports IsConfirmed, every later ValidateKey call returns False.
    ''' </summary>
    Private Shared broadcaster As LicenseBroadcaster 'Detects the same key in use on another computer

    ' This method returns the number of trial days that are left
    Public Shared Function GetTrialDaysRemaining() As Integer
        ' The creation time of this shared folder marks the trial start, so creating it on the
        ' first call starts the 30 days.
        Dim trialFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringTable.StringAt430())
        If Not IO.Directory.Exists(trialFolder) Then IO.Directory.CreateDirectory(trialFolder)
        Dim trialLength As Double = 30
        ' For a folder created 10.4 days ago, 30 - 10.4 = 19.6, which CInt rounds to 20. After
        ' expiry the result goes negative.
        Return CInt(trialLength - DateTime.Now.Subtract(IO.Directory.GetCreationTime(trialFolder)).TotalDays)
    End Function

    'This procedure handles trial counting.
    'It returns a boolean, true if trial is not expired
    Public Shared Function IsTrialActive() As Boolean
        Dim trialFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringTable.StringAt430())
        If Not IO.Directory.Exists(trialFolder) Then IO.Directory.CreateDirectory(trialFolder)
        Dim now As DateTime = DateTime.Now
        ' Elapsed days are rounded by CInt, so 30.4 days becomes 30 and the trial is still active.
        ' A creation time later than now gives a negative count and is rejected.
        Select Case CInt(now.Subtract(IO.Directory.GetCreationTime(trialFolder)).TotalDays)
            Case Is > 30
                Return False
            Case Is < 0
                Return False
            Case Else
                Return True
        End Select
    End Function

    Friend Shared Property LicenseKey As String
        Get
            Return currentKey
        End Get
        Set(ByVal value As String)
            currentKey = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a six-character code that is cached in a Static for the life of the process. The
    ''' padding at the end means the code is built only once.
    ''' </summary>
    Friend Shared Function GetMachineCode() As String
        Static cachedCode As String = ""
        If Not String.IsNullOrEmpty(cachedCode) Then Return cachedCode

        Dim boardInfo As String = ""
        Dim code As String = ""

        Try
            'The first character of each property of the first motherboard
            'goes into a 6 character code.
            Dim searchResult As New System.Management.ManagementObjectSearcher("SELECT Model, Manufacturer, Product, SerialNumber FROM Win32_BaseBoard")
            ' Only the first baseboard object is read (Exit For). Each non-blank property adds its
            ' first character, so up to four characters come from the board.
            For Each queryObj As System.Management.ManagementObject In searchResult.Get()
                For Each mboItem As System.Management.PropertyData In queryObj.Properties
                    If mboItem.Value IsNot Nothing Then
                        If Not String.IsNullOrEmpty(mboItem.Value.ToString.Trim) Then
                            boardInfo = boardInfo & mboItem.Value.ToString
                            boardInfo = boardInfo & "/"
                            code = code & mboItem.Value.ToString.Substring(0, 1)
                        End If
                    End If
                Next
                Exit For
            Next
        Catch ex As Exception
        End Try

        Try
            'The machine GUID fills the code up to 6 characters
            Dim registryKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Cryptography")
            If registryKey IsNot Nothing Then
                Dim machineGuid As String = registryKey.GetValue("MachineGuid", "").ToString()
                boardInfo = boardInfo & machineGuid
                ' The GUID supplies only the missing characters. For example, 4 board characters
                ' plus the first 2 GUID characters make 6. If the GUID is too short, Substring
                ' throws and the catch leaves the code unchanged.
                code = code & machineGuid.Substring(0, System.Math.Max(6 - code.Length, 0))
            End If
            registryKey.Close()
        Catch ex As Exception
        End Try

        ' Pads with "0" so the code is always six characters, matching the six-character slot at
        ' key positions 21 to 26 that ValidateKey compares.
        While code.Length < 6
            code = code & "0"
        End While
        cachedCode = code
        Return code
    End Function

    ''' <summary>
    ''' Validates again on every read and relies on ValidateKey's cache to skip repeated signature
    ''' checks.
    ''' </summary>
    Friend Shared ReadOnly Property IsCurrentKeyValid As Boolean
        Get
            Dim key As String = currentKey
            Return ValidateKey(key)
        End Get
    End Property

    'This routine checks whether the key is a valid license
    Friend Shared Function ValidateKey(ByVal key As String) As Boolean
        ' These Static locals keep their values across all calls. Expected length 198 = 110 signed
        ' characters + 88 Base64 characters, which is the encoding of a 64-byte signature from the
        ' 512-bit key.
        Static keyLength As Integer = 198
        Static publicKeyBlob As String = "BgIAAACkAABSU0ExAAIAAAEAAQAL04ezUyisIodP9rDhncfZRHn7Jd8y0Gr7Gs2ds0iaWYwLBUVmnTtLNCeu+cDamw9F5NarMZgl5f3cdeaf+Sm6"
        Static keySize As Integer = 512
        Static signatureEngine As RSACryptoServiceProvider
        Static md5 As New MD5CryptoServiceProvider
        Static lastKey As String = "" 'Local cache
        Static lastResult As Boolean = False
        Static lastCheck As DateTime = DateTime.Now 'Last check time
        Static failedAttempts As Integer = 0 'Attempts

        'This performs pre-verification tests on the key
        If String.IsNullOrEmpty(key) Then Return False
        Dim isNewKey As Boolean = lastKey <> key
        ' Counts a new key arriving after a False result. lastResult starts False, so the first
        ' key also counts. Above 99, every key is rejected until the process restarts.
        If isNewKey And Not lastResult Then failedAttempts += 1
        If failedAttempts > 99 Then Return False
        If key.Length <> keyLength Then Return False
        If broadcaster IsNot Nothing AndAlso broadcaster.IsConfirmed Then Return False

        If lastKey = key Then
            ' The same key within 999 seconds of its last full check returns the cached result
            ' without verifying the signature again.
            If DateTime.Now.Subtract(lastCheck).TotalSeconds < 999 Then Return lastResult
        End If

        If key.Substring(0, 2) <> requiredVersion AndAlso key.Substring(0, 2) <> "00" Then Return False

        'A key bound to a computer holds its machine code between "/" and "\"
        If key.Substring(20, 1) = "/" AndAlso key.Substring(27, 1) = "\" AndAlso key.Substring(21, 6) <> GetMachineCode() Then
            ' Reached only when the key carries "/" at position 20 and "\" at position 27 and the
            ' six characters between them differ from this machine's code. Keys without those
            ' markers skip the binding check.
            Return False
        End If

        'check the Major Version, does not currently check Minor Version
        Try
            ' Characters 2 and 3 hold the major version. "05" on an application with major version
            ' 6 is rejected. A non-numeric value makes Parse throw, which also rejects the key.
            If Integer.Parse(key.Substring(2, 2)) < My.Application.Info.Version.Major Then Return False
        Catch
            Return False
        End Try

        ' The result is reset and the key and time recorded before verification, so an exception
        ' below leaves this key cached as False.
        lastResult = False
        lastKey = key
        lastCheck = DateTime.Now

        ' The RSA provider is built once in the machine key store and loaded with the Base64 CSP
        ' blob, then reused for later calls.
        If signatureEngine Is Nothing Then
            Dim cspParams As New CspParameters
            cspParams.Flags = CspProviderFlags.UseMachineKeyStore
            If signatureEngine Is Nothing Then signatureEngine = New RSACryptoServiceProvider(keySize, cspParams)
            signatureEngine.ImportCspBlob(Convert.FromBase64String(publicKeyBlob))
        End If

        Try
            'The first 110 characters are the signed data, the rest is the signature
            Dim signedData As String = key.Substring(0, 110)
            Dim signature As String = key.Substring(110)

            ' Hashes the ASCII bytes of the signed part with MD5 and checks that hash against the
            ' Base64-decoded signature. Malformed Base64 throws and is swallowed.
            lastResult = signatureEngine.VerifyHash(md5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(signedData)), CryptoConfig.MapNameToOID("MD5"), Convert.FromBase64String(signature))

            'If the license key is valid, check whether it is to be used on a specific domain
            If lastResult Then
                ' The domain field starts at position 20 and runs up to the first "/".
                Dim licensedDomain As String = signedData.Substring(20)
                licensedDomain = licensedDomain.Substring(0, licensedDomain.IndexOf("/"))

                ' An empty field means "/" sits at position 20. The first 20 characters then
                ' become the identifier that is watched for on the network.
                If String.IsNullOrEmpty(licensedDomain) Then 'Any-computer license
                    If broadcaster Is Nothing Then broadcaster = New LicenseBroadcaster(signedData.Substring(0, 20))
                Else
                    Dim compdomain As String = Environment.UserDomainName.ToLower
                    If compdomain.IndexOf(".") > 0 Then compdomain = compdomain.Substring(0, compdomain.IndexOf("."))
                    ' Only the first label is compared, case-insensitively. Licensed "Sales.corp"
                    ' and user domain "SALES" both reduce to "sales" and match.
                    If licensedDomain.IndexOf(".") > 0 Then licensedDomain = licensedDomain.Substring(0, licensedDomain.IndexOf("."))

                    'If the domain name does not match or is empty, then invalid license
                    If licensedDomain.ToLower <> compdomain Or String.IsNullOrEmpty(licensedDomain) Then Return Not lastResult
                End If
            End If
        Catch
        End Try
        Return lastResult
    End Function

    ''' <summary>
    ''' Two minutes after creation, broadcasts "A" plus the identifier on UDP port 7560 and then
    ''' listens on that port. Hearing the same identifier from another host sets IsConfirmed and
    ''' shows a warning.
    ''' </summary>
    Private NotInheritable Class LicenseBroadcaster
        Private licenseId As String 'The license key for this instance
        Private Const Port As Integer = 7560
        Private udpSocket As Socket
        Private startupTimer As System.Threading.Timer

        Private confirmed As Boolean = False
        Public ReadOnly Property IsConfirmed As Boolean
            Get
                Return confirmed
            End Get
        End Property

        Public Sub New(ByVal key As String)
            licenseId = key
            ' A one-shot timer: due after 120000 ms, and a period of -1 turns off repeats.
            startupTimer = New System.Threading.Timer(AddressOf Start, Nothing, 120000, -1)
        End Sub

        Private Sub Start(ByVal state As Object) 'Startup code
            Try
                udpSocket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                udpSocket.EnableBroadcast = True
                udpSocket.MulticastLoopback = False
                ' This first socket only sends the announcement and is then closed. The second
                ' socket binds the port to listen, and MulticastLoopback is off.
                udpSocket.SendTo(System.Text.Encoding.ASCII.GetBytes("A" & licenseId), New IPEndPoint(IPAddress.Broadcast, Port))
                udpSocket.Close()

                udpSocket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                udpSocket.EnableBroadcast = True
                udpSocket.MulticastLoopback = False
                udpSocket.Bind(New IPEndPoint(IPAddress.Any, Port))
                ' VB array bounds are inclusive, so the buffer holds 1025 bytes, though receives
                ' are limited to 1024.
                Dim byt(1024) As Byte
                udpSocket.BeginReceive(byt, 0, 1024, SocketFlags.None, AddressOf OnReceive, byt)
            Catch ex As Exception
            End Try
        End Sub

        Private Sub OnReceive(ByVal ar As IAsyncResult)
            Try
                Dim byt() As Byte = CType(ar.AsyncState, Byte())
                Dim received As Integer = udpSocket.EndReceive(ar)
                Dim package As String = System.Text.Encoding.ASCII.GetString(byt, 0, received)
                If package.Length > 1 Then
                    Dim command As String = package.Substring(0, 1)
                    Dim receivedKey As String = package.Substring(1)
                    ' The first character is the command and the rest the identifier. Only a
                    ' matching identifier has any effect.
                    If receivedKey = licenseId Then
                        confirmed = True
                        ' Only an "A" announcement gets a "B" reply, so the announcer learns of
                        ' the clash too. A "B" never triggers another reply, which stops endless
                        ' echoes.
                        If command = "A" Then
                            udpSocket.SendTo(System.Text.Encoding.ASCII.GetBytes("B" & receivedKey), New IPEndPoint(IPAddress.Broadcast, Port))
                        End If
                        MessageBox.Show(LocalizedStrings.GetString03(), LocalizedStrings.GetString04(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
                byt = New Byte(1024) {}
                ' A fresh buffer is passed and the receive re-armed so the next datagram is
                ' handled.
                udpSocket.BeginReceive(byt, 0, 1024, SocketFlags.None, AddressOf OnReceive, byt)
            Catch ex As Exception
                ' On any error the socket is closed and listening stops. The confirmed flag keeps
                ' whatever value it already had.
                Try
                    udpSocket.Close()
                Catch
                End Try
            End Try
        End Sub
    End Class
End Class
