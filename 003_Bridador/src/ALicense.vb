''' <summary>
''' Parses, verifies and interprets a product key that decides whether the program runs licensed or
''' as a free edition limited to FreeNodeLimit nodes. The Code setter normalizes the key and reads a
''' version number, a feature number and a buyer code from fixed character positions. MasterCheck
''' then combines Verify's DSA signature check (done with BouncyCastle), the fingerprint lists in
''' Test3 and Test4, and date rules into a verdict and messages. Keys are read from and written to
''' My.Settings.ProductKeyType1 through the constructors, Load, Save and Delete, and
''' SaveSolveOrScriptAllowed and VersionOk are thin wrappers over MasterCheck.
''' </summary>
Class ALicense

    ''' <summary>
    ''' Node count up to which an unlicensed copy may still save, solve or run scripts; MasterCheck
    ''' also puts it into the free-edition message.
    ''' </summary>
    Public Const FreeNodeLimit As Integer = 1000

    ''' <summary>
    ''' Normalized key as left by the Code setter, with a leading and a trailing "="; it is blanked
    ''' when parsing throws.
    ''' </summary>
    Private ProductKey As String
    Private _Features As Integer
    Private _UniqueCode As String
    ''' <summary>
    ''' Stays 0 until a key parses, and 0 falls into the failing Case Else of MasterCheck.
    ''' </summary>
    Private _VersionAllowed As Integer = 0
    Private Const publickey As String = "<DSAKeyValue><P>uzMgSP0jtd1407vylm8s5vB7zVLseqb9UqlU+RRQ5+XvlW7/mTI9ZMrFG9iT8GSzcfkp8S3XX4kw1wtI2haGfQ==</P><Q>kTBzp4piQCocDJETFNePxFHtpHk=</Q><G>KnFQDciM8Wvg20dW1N2t5x/iVoKCimWeBYSu+3wts5IWXXxYp5REtY1AHRmkN/kk6/GPlJUNfwG2aEnPp1DC0g==</G><Y>E9kJXqUJ70n99pzw9ejJeErTyRTfCvxlmuKc4kTq1df4X7UmpPPBUh23pEVmcFPoTvhXXop9M5XWi9ynqV5K/g==</Y><J>AAAAAUoSz7GSRTlKIZrfulI0+uYmXPrx/Jrs1v4e+MdDJ3KNAKbKkYsYekg5UgNc</J><Seed>AMJC5Rf5zZ5FmC7ByqMdmuyNo9M=</Seed><PgenCounter>A0k=</PgenCounter></DSAKeyValue>"
    Private publicKeyP As Byte() = {&H0}
    Private publicKeyQ As Byte() = {&H0}
    Private publicKeyG As Byte() = {&H0}
    ''' <summary>
    ''' These four arrays are what Verify passes to VerifyBouncyCastle as the DSA P, Q, G and Y
    ''' values.
    ''' </summary>
    Private publicKeyY As Byte() = {&H0}

    'This is here only to perform the once off generation for new keys.
    Public Sub NewKeys()
        ' Creates a new 512-bit DSA key pair and shows the public-only and full XML in input boxes
        ' so they can be copied out.
        Dim DSA As New System.Security.Cryptography.DSACryptoServiceProvider(512)
        InputBox("public key", , DSA.ToXmlString(False))
        InputBox("private key", , DSA.ToXmlString(True))
    End Sub

    Public Sub New(NewCode As String)
        ' Goes through the Code setter, so the key is normalized and its fields are filled before
        ' any check is made.
        Code = NewCode
    End Sub

    'Default to provided legacy code
    Public Sub New()
        Code = My.Settings.ProductKeyType1
    End Sub

    Private Property Code As String
        Get
            Return ProductKey
        End Get
        Set(value As String)
            ' Any exception from the Substring calls, such as a key shorter than 64 characters
            ' making the length negative, lands in the Catch, which blanks the key.
            Try
                If Not String.IsNullOrEmpty(value) Then
                    value = value.Trim
                    ' Padding comes before whitespace removal, and a key that is already
                    ' normalized passes through unchanged, so Save followed by Load gives back the
                    ' same key.
                    If Not value.EndsWith("=") Then value += "="
                    If Not value.StartsWith("=") Then value = "=" + value
                    value = value.Replace(vbCrLf, "")
                    value = value.Replace(" ", "")
                    value = value.Replace(vbTab, "")
                    ' Also removes zero-width spaces, which are not visible in pasted text.
                    value = value.Replace(ChrW(8203), "")
                    ' Layout after normalizing: index 0 is "=", indexes 1 to 3 hold the version, 5
                    ' and 6 the features, 8 up to Length-57 the buyer code, and the last 56
                    ' characters are one unread character, 54 signature characters and the final
                    ' "=".
                    ProductKey = value
                    'Extract Versions Allowed
                    _VersionAllowed = CommonUtilities.ValInt(ProductKey.Substring(1, 3))
                    'Extract Features
                    _Features = CommonUtilities.ValInt(ProductKey.Substring(5, 2))
                    'Extract Unique Code
                    _UniqueCode = ProductKey.Substring(8, ProductKey.Length - 56 - 8)
                Else
                    ' An empty key leaves ProductKey and _UniqueCode as they were; MasterCheck
                    ' still fails it because Verify rejects an empty ProductKey.
                    _VersionAllowed = 0
                    _Features = 0
                End If
            Catch
                ProductKey = ""
                _VersionAllowed = 0
                _Features = 0
            End Try
        End Set
    End Property

    'Bad things can happen when parsing invalid user input. Ensure those situations return false
    Private Function Verify() As Boolean
        ' A key that is empty, or was blanked by a failed parse, is reported by MasterCheck as "No
        ' product key".
        If String.IsNullOrEmpty(ProductKey) Then Return False
        Try
            ' The signed text is everything from index 1 up to Length-57, so it covers the
            ' version, the features and the buyer code.
            Dim I1Input As String = ProductKey.Substring(1, ProductKey.Length - 56 - 1)
            ' Adding "==" makes 56 base64 characters, which decode to 40 bytes: 20 for r and 20
            ' for s. Characters that are not base64 throw FormatException and give False.
            Dim I5DSACode As Byte() = Convert.FromBase64String(ProductKey.Substring(ProductKey.Length - 55, 54) + "==")
            Using SHA1 As New System.Security.Cryptography.SHA1Managed
                ' The hash is taken over the UTF-16 (Encoding.Unicode) bytes of the text, so the
                ' signer must hash the same encoding.
                Dim I4Hash As Byte() = SHA1.ComputeHash(System.Text.Encoding.Unicode.GetBytes(I1Input))
                'Convert signature into two numbers (each 20 bytes long raw value)
                Dim I3SigR(19), I3SigS(19) As Byte
                Array.ConstrainedCopy(I5DSACode, 0, I3SigR, 0, 20)
                Array.ConstrainedCopy(I5DSACode, 20, I3SigS, 0, 20)
                'The MSCAPI CryptSignHash function decrypts the signature in reverse byte order (see http://msdn.microsoft.com/library/en-us/security/Security/cryptsignhash.asp)
                Dim I8HashReversed(I4Hash.Length - 1) As Byte
                Array.Copy(I4Hash, I8HashReversed, I4Hash.Length)
                Array.Reverse(I8HashReversed)
                ' Both byte orders of the hash are tried: a match on the reversed hash returns
                ' False, and only a match on the hash as computed returns True.
                If VerifyBouncyCastle(I8HashReversed, publicKeyP, publicKeyQ, publicKeyG, publicKeyY, I3SigR, I3SigS) Then
                    Return False
                Else
                    Return VerifyBouncyCastle(I4Hash, publicKeyP, publicKeyQ, publicKeyG, publicKeyY, I3SigR, I3SigS)
                End If
            End Using
        Catch ex As InvalidOperationException
            ' An InvalidOperationException is not turned into False; it is rethrown as an
            ' exception carrying only this code string.
            Throw New System.Exception("E102391")
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a .NET DSA provider from the key parts and checks the hash against the 40-byte r||s
    ''' form that VerifyHash expects, with SHA1 named as the hash.
    ''' </summary>
    Private Function VerifyDotNet(hash() As Byte, p() As Byte, q() As Byte, g() As Byte, y() As Byte, r() As Byte, s() As Byte) As Boolean
        Dim DSA As New System.Security.Cryptography.DSACryptoServiceProvider
        DSA.ImportParameters(New System.Security.Cryptography.DSAParameters With {
                .P = p,
                .Q = q,
                .G = g,
                .Y = y
        })
        Dim SignedHash As Byte() = New Byte(39) {}
        Array.ConstrainedCopy(r, 0, SignedHash, 0, 20)
        Array.ConstrainedCopy(s, 0, SignedHash, 20, 20)
        Return DSA.VerifyHash(hash, "SHA1", SignedHash)
    End Function

    Private Function VerifyBouncyCastle(hash() As Byte, p() As Byte, q() As Byte, g() As Byte, y() As Byte, r() As Byte, s() As Byte) As Boolean

        ' Each array is one byte longer, and the copies start at index 1, leaving a leading zero
        ' byte. BouncyCastle's BigInteger reads bytes as big-endian two's complement, so this
        ' keeps values with a high first bit positive.
        Dim Ps(p.Length) As Byte
        Dim Qs(q.Length) As Byte
        Dim Gs(g.Length) As Byte
        Dim Ys(y.Length) As Byte
        Array.ConstrainedCopy(p, 0, Ps, 1, p.Length)
        Array.ConstrainedCopy(q, 0, Qs, 1, q.Length)
        Array.ConstrainedCopy(g, 0, Gs, 1, g.Length)
        Array.ConstrainedCopy(y, 0, Ys, 1, y.Length)
        Dim pInt As New Org.BouncyCastle.Math.BigInteger(Ps)
        Dim qInt As New Org.BouncyCastle.Math.BigInteger(Qs)
        Dim gInt As New Org.BouncyCastle.Math.BigInteger(Gs)
        Dim yInt As New Org.BouncyCastle.Math.BigInteger(Ys)
        Dim Params As New Org.BouncyCastle.Crypto.Parameters.DsaParameters(pInt, qInt, gInt)
        Dim PubKey As New Org.BouncyCastle.Crypto.Parameters.DsaPublicKeyParameters(yInt, Params)
        Dim Sign As New Org.BouncyCastle.Crypto.Signers.DsaSigner
        ' False puts the signer into verify mode with only the public key.
        Sign.Init(False, PubKey)

        ' r and s get the same leading zero byte as the key parts, so they are also read as
        ' positive numbers.
        Dim rs(r.Length) As Byte
        Dim ss(s.Length) As Byte
        Array.ConstrainedCopy(r, 0, rs, 1, r.Length)
        Array.ConstrainedCopy(s, 0, ss, 1, s.Length)
        Dim rInt As New Org.BouncyCastle.Math.BigInteger(rs)
        Dim sInt As New Org.BouncyCastle.Math.BigInteger(ss)
        Return Sign.VerifySignature(hash, rInt, sInt)
    End Function

    Public Sub Save()
        ' Stores the normalized form, not the text as typed.
        My.Settings.ProductKeyType1 = Code
    End Sub

    Public Sub Delete()
        My.Settings.ProductKeyType1 = ""
    End Sub

    'Replace the code with the stored one, as the parameterless constructor does
    Public Sub Load()
        Code = My.Settings.ProductKeyType1
    End Sub

    Public ReadOnly Property VersionNumber As Integer
        Get
            Return _VersionAllowed
        End Get
    End Property

    Public ReadOnly Property Features As Integer
        Get
            Return _Features
        End Get
    End Property

    Public ReadOnly Property UniqueCode As String
        Get
            ' Underscores in the key stand for spaces in the buyer name; this returns Nothing if
            ' no key has parsed.
            Return _UniqueCode?.Replace("_", " ")
        End Get
    End Property

    'True only when MasterCheck accepts the key for this version
    Public ReadOnly Property VersionOk As Boolean
        Get
            ' Every out value is thrown away, and only the verdict is returned.
            Return MasterCheck(Nothing, Nothing, Nothing, Nothing, Nothing)
        End Get
    End Property

    Private Function Test3() As Boolean
        Dim revokedKeysArray3 As New List(Of String) From {"1/dXn", "13Vpg", "1AWEP", "1b8st", "1C6il", "1DMhQ", "1ggOb", "1H9Db", "1KZMp", "1MOKi", "1p6K8", "1PrhP", "1Q83M", "1sYPT", "1TolS", "1Ugna", "1VrmW", "1xlUa", "1Xtv8", "1yKs8", "1ywwp", "20VK7", "21Pet", "21Q3W", "23/Aw", "23B7j", "23U4O", "24Kd1", "26Hef", "26VF0", "270ag", "27HYh", "27Zir", "29hgQ", "29NU3", "29zZa", "2Ap7i", "2aWOW", "2bvOT", "2BZg+", "2CIwc", "2DdBB", "2DvZt", "2fcug", "2fJx9", "2fts6", "2G1y5", "2gpzh", "2Gubg", "2HB3l", "2HgJA", "2hnhW", "2j5un", "2Jkp0", "2kgij", "2kv1j", "2Mh/G", "2oQPl", "2p9CH", "2pjQh", "2Q/6w", "2qbWq", "2QnwP", "2RHyM", "2S/Nj", "2si5d", "2TCGA", "2TEsQ", "2tY/X", "2Uovm", "2V9mF", "2wvSO", "2X8fB", "2z4P3", "2Z6Rp", "2ZGOO", "4/E5j", "4/PJz", "40+sc", "43ZV6", "45BxD", "45wPp", "46Qy7", "46Sl1", "47MeG", "47tX/", "4A3v8", "4Am40", "4AYSk", "4bgyd", "4Dbye", "4DeJz", "4DXeo", "4eIhw", "4EqsA", "4EzhM", "4FDMj", "4I/Z0", "4Io8s", "4Iq65", "4jTq+", "4jU4n", "4K0Jb", "4LeTY", "4LPsg", "4mPmg", "4NDPe", "4Ngyn", "4nyoT", "4o96A", "4OLJW", "4PFSD", "4PyBh", "4RaIw", "4RmhK", "4rQOj", "4uee5", "4vFfb", "4vHxv", "4wb2g", "4xCet", "4XHJ5", "4xwTm", "4ya5+", "4YMCF", "4ZhV8", "4ZOs/", "4Zw8+", "5BDdd", "60a7f", "62mQl", "6CW1w", "6kD1E", "6RlRG", "6tzoU", "7mRXt", "7QuYB", "7XIkf", "7xvdM"}
        Dim len3 As Integer = ProductKey.Length - 1
        ' Fingerprint built from the third version digit and four characters inside the signature
        ' area, at Length-41, Length-34, Length-26 and Length-18.
        Dim exceptionRule3 As String = ProductKey(3) + ProductKey(len3 - 40) + ProductKey(len3 - 33) + ProductKey(len3 - 25) + ProductKey(len3 - 17)
        ' True means the fingerprint is not in the revoked list, so the key is allowed to
        ' continue.
        Return Not revokedKeysArray3.Contains(exceptionRule3)
    End Function

    Private Function Test4() As Boolean
        Dim revokedKeysArray4 As New List(Of String) From {"2HygW", "45c68", "4b2h7", "4Ebo5", "4F0Hk", "4pgrJ", "4PWMw", "4QNqW", "4YeX/", "51FSN", "53L4z", "5A5rb", "5Ba05", "5de5K", "5ljZo", "5rlql", "5S5Is", "5SZYI", "5zABN", "6cHBc", "6FST/", "6Mzsu", "6o4bV", "6xmZ9"}
        Dim len4 As Integer = ProductKey.Length - 1
        Dim exceptionRule4 As String = ProductKey(3) + ProductKey(len4 - 40) + ProductKey(len4 - 33) + ProductKey(len4 - 25) + ProductKey(len4 - 17)
        ' Works the other way from Test3: it is True only when the fingerprint is in this list and
        ' the version is 6 or lower. Only these keys open versions 1 to 6 with features 20.
        Return _VersionAllowed <= 6 AndAlso revokedKeysArray4.Contains(exceptionRule4)
    End Function

    'True - Good. Allow access
    'False - Bad. A certain condition of failure was met. Don't get the other parameters and restrict access
    Public Function MasterCheck(ByRef nonCommercial As Boolean, ByRef temporary As Boolean, ByRef temporaryExpiryDate As Date, ByRef failReason As String, ByRef message As String) As Boolean
        ' Taken before any checks so that a success message can append the buyer; the outcome is
        ' made only of the assignments to MasterCheck below, which are written on every path.
        Dim uniqueCodeFromProductKey As String = _UniqueCode?.Replace("_", " ")
        nonCommercial = False
        temporary = False
        failReason = ""
        If Verify() Then
            If Test3() Then
                ' The version number picks a rule family; the feature number then picks, within
                ' it, between non-commercial (15), full (20) and time-limited (above 20).
                Select Case _VersionAllowed
                    Case 1, 2, 3, 4, 5, 6
                        Select Case _Features
                            Case 15
                                nonCommercial = True
                                ' For versions 1 to 6, every features value except an allowed 20
                                ' fails.
                                MasterCheck = False
                                failReason = "License is for an earlier version of Bridador. 24 or lower."
                            Case 20
                                If Test4() Then
                                    MasterCheck = True
                                    message = "Activated. All functionality is available."
                                Else
                                    uniqueCodeFromProductKey = ""
                                    MasterCheck = False
                                    failReason = "License is for an earlier version of Bridador. 24 or lower."
                                End If
                            Case Is > 20
                                temporary = True
                                MasterCheck = False
                                failReason = "License expired."
                            Case Else
                                MasterCheck = False
                                failReason = "License is for an earlier version of Bridador. 24 or lower."
                        End Select
                    Case 7, 16, 22, 24, 26 To 29
                        Select Case _Features
                            Case 15
                                nonCommercial = True
                                MasterCheck = True
                                message = "Activated. Non-commercial use only. All functionality is available."
                            Case 20
                                MasterCheck = True
                                message = "Activated. All functionality is available."
                            Case Is > 20
                                temporary = True
                                MasterCheck = False
                                failReason = "License expired."
                            Case Else
                                MasterCheck = False
                                failReason = "License is for a later version of Bridador."
                        End Select
                    ' For version 25, a features value above 20 encodes an expiry month counted
                    ' from a base year. For example, 21 gives month 1 of the base year, 24 gives
                    ' month 4, and 33 gives (33-21)\12 = 1 year later and (12 Mod 12)+1 = month 1.
                    Case 25
                        If _Features > 20 Then
                            temporary = True
                            Dim termExpiryYear As Integer = 2022 + (_Features - 21) \ 12
                            Dim termExpiryMonth As Integer = ((_Features - 21) Mod 12) + 1
                            temporaryExpiryDate = New Date(termExpiryYear, termExpiryMonth, 1)
                            ' The key fails if its expiry plus two days of grace is before the
                            ' value returned by CommonCode.BuildDate, or before the current time.
                            If temporaryExpiryDate.AddDays(2) < CommonCode.BuildDate() Then
                                MasterCheck = False
                            Else
                                MasterCheck = temporaryExpiryDate.AddDays(2) >= Date.Now
                            End If
                            If MasterCheck Then
                                message = "Activated. Valid until " + temporaryExpiryDate.ToString("yyyy-MM-dd") + "."
                            Else
                                failReason = "License expired."
                            End If
                        Else
                            MasterCheck = False
                            failReason = "License is for a later version of Bridador."
                        End If
                    Case 30 To 299
                        ' For versions 30 to 299, the version itself is a month: 30 is month 1 of
                        ' the base year, 41 is month 12, and 42 is month 1 of the next year.
                        Dim LicenseYear As Integer = 2024 + ((_VersionAllowed - 30) \ 12)
                        Dim LicenseMonth As Integer = ((_VersionAllowed - 30) Mod 12) + 1
                        Dim CorrespondingDate As New Date(LicenseYear, LicenseMonth, 1)
                        Select Case _Features
                            Case 20
                                ' A perpetual key covers builds whose CommonCode.BuildDate is no
                                ' later than two days after the encoded month starts, with no
                                ' limit on the current date.
                                MasterCheck = CorrespondingDate.AddDays(2) >= CommonCode.BuildDate()
                                If MasterCheck Then
                                    message = "Activated. All functionality is available for this version and updates released before" & vbCrLf & CorrespondingDate.ToString("yyyy-MM-dd") + "."
                                Else
                                    failReason = "License is only valid for updates released before " + CorrespondingDate.ToString("yyyy-MM-dd")
                                End If
                            Case Is > 20
                                temporary = True
                                ' A time-limited key runs (features - 20) months past the encoded
                                ' month, for example features 23 gives three months.
                                temporaryExpiryDate = CorrespondingDate.AddMonths(_Features - 20)
                                If temporaryExpiryDate.AddDays(2) < CommonCode.BuildDate() Then
                                    MasterCheck = False
                                Else
                                    MasterCheck = temporaryExpiryDate.AddDays(2) >= Date.Now
                                End If
                                If MasterCheck Then
                                    message = "Activated. Valid until " + temporaryExpiryDate.ToString("yyyy-MM-dd") + "."
                                Else
                                    failReason = "License expired."
                                End If
                            Case Else
                                MasterCheck = False
                                failReason = "License is for a later version of Bridador."
                        End Select
                    Case Else
                        'Cannot activate future or past license
                        MasterCheck = False
                        failReason = "License is for a later version of Bridador."
                End Select
            Else
                MasterCheck = False
                failReason = "Product key is revoked. For assistance, email support@vendor-help.example"
            End If
        Else
            MasterCheck = False
            If String.IsNullOrEmpty(ProductKey) Then
                failReason = "No product key."
            Else
                ' A key that is present but fails the signature check, or throws while being
                ' checked, gets this message.
                failReason = "Product key is corrupt. For assistance, email support@vendor-help.example"
            End If
        End If

        If MasterCheck Then
            ' The message is only set on success paths, so the buyer line is added only after a
            ' success message.
            If Not String.IsNullOrEmpty(uniqueCodeFromProductKey) Then message += vbCrLf + vbCrLf + "Buyer: " & uniqueCodeFromProductKey
        Else
            ' Any failure overwrites message with the free-edition text, whatever was set earlier;
            ' failReason keeps the specific cause.
            message = "Free edition. Cannot solve, save or run scripts on models with more than " & FreeNodeLimit & " nodes."
        End If

    End Function

    ''' <summary>
    ''' A licensed key allows any size; otherwise the limit applies, so 1000 nodes pass and 1001 do
    ''' not. noMessage receives MasterCheck's message, and other outputs are discarded.
    ''' </summary>
    Public Function SaveSolveOrScriptAllowed(numberOfNodes As Integer, ByRef noMessage As String) As Boolean
        Dim nonCommercial As Boolean = False
        Dim temporary As Boolean = False
        Dim temporaryExpiryDate As Date = New Date
        Dim failReason As String = Nothing
        If MasterCheck(nonCommercial, temporary, temporaryExpiryDate, failReason, noMessage) Then
            SaveSolveOrScriptAllowed = True
        Else
            SaveSolveOrScriptAllowed = numberOfNodes <= FreeNodeLimit
        End If
    End Function
End Class
