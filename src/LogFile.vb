' Appends log lines to a per-day file named from the log folder, member id and date, or to an
' in-memory Buffer that Flush writes out. Add and AddTimed write plain text, with AddTimed adding
' a time prefix; AddSec encrypts each line with AES and writes it as Base64. The AES key and IV
' are derived once per instance from the date of first use.
Namespace IB_Data_Feed
Public Class LogFile
  Public FilePath As String = ""
  Public UseBuffer As Boolean = False
  Public Buffer As String = ""
  Private mKey As String = ""
  Private aesNow As System.Security.Cryptography.Aes
  Public Ready As Boolean

  Friend Sub AutoFilePath()
    On Error Resume Next
    ' One file per member per day; the path is fixed at first use and not rebuilt after midnight.
    FilePath = LogFolder & "tg" & MemberID & Format(Now, "yyMMdd") & "IB.log"

    Ready = True
  End Sub

  Private Sub AesCreate()
    On Error Resume Next
    aesNow = System.Security.Cryptography.Aes.Create()
    mKey = Format(Now, "yyMMdd")
    ' PBKDF2 with a fixed salt turns the yyMMdd date string into key material.
    Dim k As New Security.Cryptography.Rfc2898DeriveBytes(mKey, System.Text.Encoding.ASCII.GetBytes("<SALT_PLACEHOLDER>"))
    ' 32 bytes give an AES-256 key; the IV is the next 16 bytes from the same derivation.
    aesNow.Key = k.GetBytes(32)
    aesNow.IV = k.GetBytes(16)
  End Sub

  Friend Sub Add(ByVal vString As String)
    On Error Resume Next

    If UseBuffer = True Then
      Buffer &= vString & vbCrLf
    Else
      If Len(FilePath) = 0 Then AutoFilePath()
      My.Computer.FileSystem.WriteAllText(FilePath, vString & vbCrLf, True)
    End If
  End Sub

  Friend Sub AddSec(ByVal vString As String, Optional vblnIncludeTime As Boolean = False)
    On Error Resume Next
    Dim vNext As String
    If vblnIncludeTime Then
      If MarketOpen = True Then
        vString = FormatDateTime(MarketOpenTime.AddSeconds(MarketSeconds), DateFormat.LongTime) & ">" & vString
      Else
        vString = FormatDateTime(MarketNow, DateFormat.LongTime) & ">" & vString
      End If
    End If

    vNext = ""
    ' Lines over 250 characters are split: 240 characters plus "..." go out now, the rest from
    ' character 241 recursively, e.g. 600 characters give parts of 240, 240 and 120.
    If Len(vString) > 250 Then
      vNext = Mid(vString, 241)
      vString = Left(vString, 240) & "..."
    End If

    'CryptLogHere
    Dim toEncrypt As Byte() = System.Text.Encoding.Unicode.GetBytes(vString)

    If aesNow Is Nothing Then AesCreate()

    Using memoryStream As New IO.MemoryStream
      Using cryptoStream As New Security.Cryptography.CryptoStream(
      memoryStream, aesNow.CreateEncryptor(), Security.Cryptography.CryptoStreamMode.Write)

        cryptoStream.Write(toEncrypt, 0, toEncrypt.Length)
        ' Closing the crypto stream writes the final padded block; ToArray before this would miss
        ' it.
        cryptoStream.Close()
      End Using

      vString = Convert.ToBase64String(memoryStream.ToArray())
    End Using


    If UseBuffer = True Then
      Buffer &= vString & vbCrLf
    Else
      If Len(FilePath) = 0 Then AutoFilePath()
      My.Computer.FileSystem.WriteAllText(FilePath, vString & vbCrLf, True)
    End If

    ' Later parts get no time prefix.
    If Len(vNext) > 0 Then AddSec(vNext, False)
  End Sub

  Friend Sub AddTimed(ByVal vString As String)
    On Error Resume Next
    vString = FormatDateTime(MarketNow, DateFormat.LongTime) & "> " & vString & vbCrLf

    If UseBuffer = True Then
      Buffer &= vString
    Else
      If Len(FilePath) = 0 Then AutoFilePath()
      My.Computer.FileSystem.WriteAllText(FilePath, vString, True)
    End If
  End Sub

  Friend Sub Flush()
    If Len(FilePath) = 0 Then AutoFilePath()
    ' With buffering off, only sets the path and writes nothing.
    If UseBuffer = True Then
      My.Computer.FileSystem.WriteAllText(FilePath, Buffer, True)
      Buffer = ""
    End If
  End Sub

End Class
End Namespace
