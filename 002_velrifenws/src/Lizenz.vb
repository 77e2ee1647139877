Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The licence check. A key is "payload.signature", both Base64; the payload is
''' "customer;binding;kind;expiry;features", where binding is this computer's PCID or the company
''' licence, kind is F (full) or T (test), expiry is yyyy-MM-dd or empty, and features is the sum
''' of the Features flags. A key counts only when its RSA SHA-256 signature verifies against the
''' public key below and its customer and binding fit; otherwise nothing is licensed.
''' </summary>
Public Class Lizenz

    <Flags>
    Public Enum Features
        UnlimitedRunTime = 1
        CGA = 2
        CustomerSave = 4
        OpenCallAPI = 8
    End Enum

    Private Const PublicKeyXml As String = "<RSAKeyValue><Modulus>sOYjkiYPMxFiEGvR9L4XMBR+8jmFFztdXFDQiAtRtgrgIDxqXEmJ5fZ+0qYI9JDn+72SFoLGNnbzeywUEHPFI8Q7iAW7W5QKAoY7wudBm9BiYT759o9spKtIhhs4uH6c2vyB9LLYwlyQHmyicmqWyBM535A2Af3gzgzSQTSKmEXbDnqcGJqA63rwEHSElCn/X6nB5HAd3oassfR3LwJGKwJTdQ6Y97BeMcHsQAIvGubYjhp1w4knSH+nEW0V6lXRFanSREBo6eUZ/lUArsYqV+iEstEPmeKLJIsiMKd/D+ulnSPgLkeSP4QHLpHwhP1QtJAQEwtrSLyPjSsPn3pclQ==</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

    Private Shared _features As Features

    Public Shared Property Licensed As Boolean
    Public Shared Property TestLicense As Boolean
    Public Shared Property KeyExist As Boolean
    Public Shared Property ExpireDate As Date = Date.MinValue
    ''' <summary>The licence key as stored.</summary>
    Public Shared Property LK As String
    Public Shared Property CompanyLicense As String

    Public Shared Sub Initialize()
        Initialize(LocalSettings.Response, LocalSettings.Kunde)
    End Sub

    Public Shared Sub Initialize(ByVal response As String, ByVal kunde As String)
        Licensed = False
        TestLicense = False
        ExpireDate = Date.MinValue
        _features = 0
        LK = response
        CompanyLicense = LocalSettings.CompanyLicense
        KeyExist = Not String.IsNullOrEmpty(response)
        If Not KeyExist Then Return
        Try
            Dim parts = response.Trim.Split("."c)
            If parts.Length <> 2 Then Return
            Dim payload = Convert.FromBase64String(parts(0))
            Using rsa As New RSACryptoServiceProvider
                rsa.FromXmlString(PublicKeyXml)
                If Not rsa.VerifyData(payload, CryptoConfig.MapNameToOID("SHA256"), Convert.FromBase64String(parts(1))) Then Return
            End Using
            Dim f = Encoding.UTF8.GetString(payload).Split(";"c)
            If f.Length <> 5 OrElse Not String.Equals(f(0), kunde, StringComparison.OrdinalIgnoreCase) Then Return
            If f(1) <> If(String.IsNullOrEmpty(CompanyLicense), PCID, CompanyLicense) Then Return
            If f(3) <> "" Then ExpireDate = Date.ParseExact(f(3), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            _features = CType(CInt(f(4)), Features)
            Licensed = (f(2) = "F")
            TestLicense = (f(2) = "T")
        Catch ex As FormatException
            ExpireDate = Date.MinValue
            _features = 0
        End Try
    End Sub

    Public Shared Function Feature(ByVal which As Features) As Boolean
        Return (_features And which) = which
    End Function

    ''' <summary>A stable ID of this computer, from its name and its user's domain.</summary>
    Public Shared ReadOnly Property PCID As String
        Get
            Using sha As SHA256 = SHA256.Create()
                Dim hash = sha.ComputeHash(Encoding.UTF8.GetBytes(Environment.MachineName.ToUpperInvariant & "|" & Environment.UserDomainName.ToUpperInvariant))
                Dim hex = BitConverter.ToString(hash, 0, 8).Replace("-", "")
                Return hex.Substring(0, 4) & "-" & hex.Substring(4, 4) & "-" & hex.Substring(8, 4) & "-" & hex.Substring(12, 4)
            End Using
        End Get
    End Property

End Class
