Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The trial licence state. The licence key, the start of the trial and the number of uses are kept
''' per user (SaveSetting), encrypted, under a name built from the assembly name and major version.
''' </summary>
Public NotInheritable Class LicenseState

    Private Const iGraceDays As Integer = 30

    ''' <summary>Key of the user code and of the stored values.</summary>
    Public Const chi As String = "YuE3Xm4aj6HWTbaLoFIhh0Z3"
    ''' <summary>Key of the licence key.</summary>
    Public Const chd As String = "cTuvcFyhF-IGecL0idz7ZC4p"

    ''' <summary>Days left of the grace period, as preatirziu last counted them.</summary>
    Public Shared lZileramase As Long

    ''' <summary>
    ''' Symmetric encryption (AES, key and IV drawn from the key text) to Base64 and back.
    ''' </summary>
    Public Class SymmCrypto

        Private Shared Function GetAes(ByVal sKey As String) As Aes
            Dim oAes As Aes = Aes.Create()
            Dim bKey() As Byte = Encoding.UTF8.GetBytes(sKey)
            oAes.Key = SHA256.Create().ComputeHash(bKey)
            oAes.IV = MD5.Create().ComputeHash(bKey)
            Return oAes
        End Function

        Public Shared Function e(ByVal sText As String, ByVal sKey As String) As String
            Using oAes As Aes = GetAes(sKey)
                Dim bText() As Byte = Encoding.UTF8.GetBytes(sText)
                Return Convert.ToBase64String(oAes.CreateEncryptor().TransformFinalBlock(bText, 0, bText.Length))
            End Using
        End Function

        ''' <summary>"" for what cannot be decrypted with this key.</summary>
        Public Shared Function d(ByVal sText As String, ByVal sKey As String) As String
            Try
                Using oAes As Aes = GetAes(sKey)
                    Dim bText() As Byte = Convert.FromBase64String(sText)
                    Return Encoding.UTF8.GetString(oAes.CreateDecryptor().TransformFinalBlock(bText, 0, bText.Length))
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Function

    End Class

    ''' <summary>This machine's code.</summary>
    Public Shared ReadOnly Property hs() As String
        Get
            Dim bHash() As Byte = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(Environment.MachineName & "|" & Environment.OSVersion.Platform.ToString & "|" & Environment.ProcessorCount))
            Return BitConverter.ToString(bHash, 0, 10).Replace("-", "")
        End Get
    End Property

    Private Shared ReadOnly Property sAppName() As String
        Get
            Return SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi)
        End Get
    End Property

    ''' <summary>The licence key a successful validation saved; "" until then.</summary>
    Public Shared ReadOnly Property c() As String
        Get
            Return GetSetting(sAppName, "position", "01", "")
        End Get
    End Property

    ''' <summary>When the trial began (round-trip date text); the first call records it.</summary>
    Public Shared Function Cind() As String
        Dim sStart As String = GetSetting(sAppName, "position", "02", "")
        If sStart = "" Then
            sStart = SymmCrypto.e(Now.ToString("o"), chi)
            SaveSetting(sAppName, "position", "02", sStart)
        End If
        Return SymmCrypto.d(sStart, chi)
    End Function

    ''' <summary>How many uses were counted.</summary>
    Public Shared Function CiteClickuri() As Long
        Dim lCount As Long
        Long.TryParse(SymmCrypto.d(GetSetting(sAppName, "position", "03", ""), chi), lCount)
        Return lCount
    End Function

    ''' <summary>Counts a use.</summary>
    Public Shared Sub ex()
        SaveSetting(sAppName, "position", "03", SymmCrypto.e((CiteClickuri() + 1).ToString, chi))
    End Sub

    ''' <summary>
    ''' Recounts lZileramase from the start of the trial; True when the grace period is over. A start
    ''' that cannot be read, or that lies after now, leaves no day.
    ''' </summary>
    Public Shared Function preatirziu() As Boolean
        Dim dtStart As Date
        If Date.TryParse(Cind(), Nothing, Globalization.DateTimeStyles.RoundtripKind, dtStart) AndAlso dtStart <= Now Then
            lZileramase = Math.Max(0, iGraceDays - (Now - dtStart).Days)
        Else
            lZileramase = 0
        End If
        Return lZileramase = 0
    End Function

End Class
