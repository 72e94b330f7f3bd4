' Binds a license to this machine through the volume serial of the drive the executable runs from.
' A request key is built from that serial, a program ID and a check character. An answer key
' carries a weighted checksum of the request key, an expiry day count in hex and its own check
' character. Check resets all result fields, verifies the answer against a freshly generated
' request key, and then fills the remaining days, the expiry date and the combined IsOk flag that
' the read-only properties expose. A non-empty general key that matches exactly skips the format
' checks and grants 365 days.
Imports System.Reflection
Imports System.Runtime.InteropServices


Public Class SoftwareRegistration
    ''' <summary>
    ''' ANSI Win32 call that writes the volume serial into the ByRef Integer and the names into the
    ''' String buffers, which is why LaufwerksInfo pre-sizes those buffers.
    ''' </summary>
    Private Declare Function GetVolumeInformation Lib "kernel32" Alias "GetVolumeInformationA" _
(ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As String, _
ByVal nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Integer, _
ByRef lpMaximumComponentLength As Integer, ByRef lpFileSystemFlags As Integer, _
ByVal lpFileSystemNameBuffer As String, ByVal nFileSystemNameSize As Integer) As Integer
    ''' <summary>
    ''' Width in hex digits of the padded drive serial, also used to locate fields inside both keys.
    ''' </summary>
    Private Const _const_DriveSerial As Integer = 8
    Private Const _const_Hexadezimal As Integer = 16

#Region " Public Properties "
    ''' <summary>
    ''' Flag die angibt, ob es sich bei der Antwort um einen Demoschlüssel handelt
    ''' </summary>
    ReadOnly Property IsDemoVersion() As Boolean
        Get
            Return _isDemoVersion
        End Get
    End Property
    Private _isDemoVersion As Boolean

    Public Property Answerkey() As String
        Get
            Return _Answerkey
        End Get
        Set(ByVal Value As String)
            _Answerkey = Value
        End Set
    End Property
    Private _Answerkey As String = String.Empty

    ReadOnly Property ExpirationDate() As Date
        Get
            Return _ExpirationDate
        End Get
    End Property
    Private _ExpirationDate As Date = Date.Now

    Public Property GeneralKey() As String
        Get
            Return _generalKey
        End Get
        Set(ByVal value As String)
            _generalKey = value
        End Set
    End Property
    Private _GeneralKey As String = String.Empty

    ReadOnly Property IsOk() As Boolean
        Get
            Return _IsOk
        End Get
    End Property
    Private _IsOk As Boolean

    ReadOnly Property IsKeysOk() As Boolean
        Get
            Return _IsKeysOk
        End Get
    End Property
    Private _IsKeysOk As Boolean

    ReadOnly Property IsDateOk() As Boolean
        Get
            Return _IsDateOk
        End Get
    End Property
    Private _IsDateOk As Boolean

    Public Property ProgramID() As String
        Get
            Return _ProgramID
        End Get
        Set(ByVal value As String)
            _ProgramID = value
        End Set
    End Property
    Private _ProgramID As String = String.Empty

    ReadOnly Property RemainingTerm() As Integer
        Get
            Return _RemainingTerm
        End Get
    End Property
    Private _RemainingTerm As Integer

    ''' <summary>
    ''' Regenerated on every read, so it follows the current drive serial and ProgramID.
    ''' </summary>
    ReadOnly Property Requestkey() As String
        Get
            _Requestkey = GenerateRequestKey()
            Return _Requestkey
        End Get
    End Property
    Private _Requestkey As String = String.Empty

    ''' <summary>
    ''' The failure values are distinct bits, so VerifyRegKey can Or several of them into one
    ''' result; only 0 means the keys match.
    ''' </summary>
    Public Enum RegKeyVerifikation
        RegKey_OK = 0
        RegKey_Falsche_Länge = 1
        RegKey_Falsche_Prüfsumme = 2
        Regkey_Falsches_Prüfzeichen = 4
        RegKey_Nicht_für_dieses_Laufwerk = 8
        RegKey_GeneralError = 16
    End Enum

#End Region

#Region " Public Methods "

    Public Function Check() As Boolean
        _Requestkey = GenerateRequestKey()
        Return Check(_Requestkey, _Answerkey)
    End Function

    ''' <summary>
    ''' Stores the given answer key so that later calls to the parameterless Check reuse it.
    ''' </summary>
    Public Function Check(ByVal answerKey As String) As Boolean
        _Answerkey = answerKey

        _Requestkey = GenerateRequestKey()
        Return Check(_Requestkey, _Answerkey)
    End Function

    Public Function Check(ByVal requestKey As String, ByVal answerKey As String) As Boolean

        ' Every result field is reset first, so a failed check never keeps values from an earlier
        ' success.
        _IsOk = False

        _IsDateOk = False
        _IsKeysOk = False
        _RemainingTerm = 0
        _ExpirationDate = Date.Now

        Dim keyText As String = answerKey

        ' A DEMO marker only sets the demo flag; the first four characters are then dropped so
        ' that the rest is parsed as a normal answer key.
        If keyText.Contains("DEMO") = True Then
            Me._isDemoVersion = True

            keyText = keyText.Remove(0, 4)
        Else
            Me._isDemoVersion = False
        End If

        ' Verification reads the _Requestkey field, which both shorter overloads refresh just
        ' before they call this one.
        _IsKeysOk = VerifyRegKey(_Requestkey, keyText) = RegKeyVerifikation.RegKey_OK



        If _IsKeysOk Then

            _RemainingTerm = TageRestlaufzeit(keyText)
            ' TimeSpan.Days truncates, so less than one full day left gives 0 and the date counts
            ' as expired.
            _IsDateOk = (_RemainingTerm > 0)
            _ExpirationDate = AblaufDatumAusAnswerKey(keyText)

            ' The program ID inside the request key must match this instance's ProgramID, or the
            ' keys fail even when every other check passed.
            If ProgrammIDAusRequestKey(_Requestkey) <> _ProgramID Then _IsKeysOk = False

        End If

        _IsOk = _IsDateOk And _IsKeysOk

        Return _IsOk

    End Function

    Public Sub New(ByVal RegCode As String, ByVal GeneralKey As String)
        _GeneralKey = GeneralKey
        _ProgramID = RegCode
        Dim f As String = New IO.FileInfo([Assembly].GetExecutingAssembly.Location).DirectoryName
        Dim fi As New IO.FileInfo(f & "\" & Application.ProductName.ToString)
        ' Takes the first three characters of the executable's folder, so "D:\Apps\Tool" gives
        ' "D:\"; a path that does not start with a drive letter, such as a UNC path, falls back to
        ' C:\.
        _Drive = fi.DirectoryName.Substring(0, 3)
        If _Drive.IndexOf(":\") <> 1 Then _Drive = "C:\"
    End Sub

    Private Function GenerateRequestKey() As String
        _Serial_Festplatte = LocalHarddriveSerial()
        ' Example: serial 00AB12CD and program ID 123 give 00AB-12CD-123 followed by the check
        ' character of 00AB12CD123; the key is 14 characters long only when the program ID has
        ' three.
        Dim _Request As String = Left(_Serial_Festplatte, 4) & "-" & Right(_Serial_Festplatte, 4) & "-" & _ProgramID & Pruefzeichen_Code(_Serial_Festplatte & _ProgramID)
        Return _Request
    End Function

    Private _Drive As String = String.Empty
    Private _Serial_Festplatte As String
    Private Function LocalHarddriveSerial() As String
        Dim VolNo As Integer
        Dim VolName As String = String.Empty
        Dim MySerial As String

        Call LaufwerksInfo(Left(_Drive, 2), VolNo, VolName)
        ' Hex of an Integer gives at most eight digits, negative serials included, and the padding
        ' fixes the width at eight, so 1A2B becomes 00001A2B.
        MySerial = Hex(VolNo)
        For i = 1 To _const_DriveSerial - Len(MySerial)
            MySerial = "0" & MySerial
        Next
        Return MySerial
    End Function

    Public Sub LaufwerksInfo(ByVal Drive As String, ByRef SerialNo As Integer, ByRef VolName As String)
        Dim MaxLen As Integer
        Dim SysFlags As Integer
        Dim MySerial As String = Space(255)
        VolName = Space(255)
        Dim MyDrive As String
        ' "C" and "C:" are both completed to "C:\" before the call.
        If Len(Drive) < 2 Then Drive = Drive & ":"
        If Len(Drive) < 3 Then Drive = Drive & "\"
        MyDrive = Left$(Drive, 3)
        Try
            GetVolumeInformation(MyDrive, VolName, Len(VolName), SerialNo, MaxLen, SysFlags, MySerial, Len(MySerial))
        Catch ex As DllNotFoundException
            ' Without kernel32 (Mono on Linux) the drive has no serial: SerialNo stays 0.
        End Try
        ' The API writes a null-terminated name into the space-filled buffer, so everything from
        ' the first null on is cut off.
        If InStr(VolName, vbNullChar) > 0 Then VolName = Left(VolName, InStr(VolName, vbNullChar) - 1)
    End Sub

    ''' <summary>
    ''' Per-position weights for Pruefsumme_Code, so at most twelve characters, counted after dashes
    ''' are removed, can be summed.
    ''' </summary>
    Private _Gewichtung() As Integer = {3, 5, 7, 11, 13, 17, 19, 23, 29, 31, 37, 41}
    ''' <summary>Berechnung des Prüfzeichens</summary>
    ''' <param name="Code">Code aus Buchstaben A bis E bzw. Ziffern 0 bis 9</param>
    Public Function Pruefzeichen_Code(ByVal Code As String) As String
        Dim Pruefziffer As Integer
        ' Maps the sum onto 0–9 and A–Z: a sum of 47 gives 11, which becomes "B"; a sum of 40
        ' gives "4".
        Pruefziffer = Pruefsumme_Code(Code) Mod 36
        If Pruefziffer <= 9 Then
            Pruefzeichen_Code = Pruefziffer
        Else
            Pruefziffer = Pruefziffer + Asc("A") - 10
            Pruefzeichen_Code = Chr(Pruefziffer)
        End If
    End Function

    ''' <summary>Berechnung der Prüfsumme</summary>
    ''' <param name="Code">Code aus Buchstaben A bis E bzw. Ziffern 0 bis 9</param>
    ''' <returns>Gewichtete Prüfsumme aus den Ziffern</returns>
    Public Function Pruefsumme_Code(ByVal Code As String) As Integer
        Code = Replace(Code, "-", "", , , CompareMethod.Text)
        Dim i As Integer
        Dim n As Integer = 0
        Dim Summe As Integer = 0
        For i = 0 To Code.Length - 1
            ' Digits add weight × value, and letters A–F add weight × their hex value from 10 to
            ' 15; any other character ends the sum with -1. Example: "1A" gives 3×1 + 5×10 = 53.
            If IsNumeric(Code.Substring(i, 1)) Then
                Summe = Summe + (_Gewichtung(i) * Val(Code.Substring(i, 1)))
            Else
                Dim bt As Integer = Convert.ToInt32(Convert.ToChar(Code.Substring(i, 1).ToUpper))
                If bt < 65 Or bt > 70 Then Return -1
                n = Convert.ToInt32(Convert.ToUInt32(Code.Substring(i, 1), _const_Hexadezimal))
                Summe = Summe + (_Gewichtung(i) * n)
            End If
        Next
        Return Summe
    End Function

    ''' <summary>
    ''' identifiziert die Identität von 2 Schlüsseln
    ''' </summary>
    ''' <param name="Request_Key">Requestkey</param>
    ''' <param name="Answer_Key">Anwserkey</param>
    ''' <returns>error level</returns>
    Public Function VerifyRegKey(ByVal Request_Key As String, ByVal Answer_Key As String) As RegKeyVerifikation

        Try
            ' An exact match with a non-empty general key skips every format check.
            If _GeneralKey <> "" And _GeneralKey = Answer_Key Then Return RegKeyVerifikation.RegKey_OK

            ' With dashes, a request key has 14 characters (XXXX-XXXX-PPPC) and an answer key has
            ' 9.
            If Request_Key.Length <> 14 Or Answer_Key.Length <> 9 Then Return RegKeyVerifikation.RegKey_Falsche_Länge

            ' The answer's last character must be the check character of the seven characters
            ' before it, counted without the dash.
            Dim _text As String = Replace(Answer_Key, "-", "")
            Dim PrüfZ As String = Right(_text, 1)
            _text = Left(_text, Len(_text) - 1)
            If PrüfZ <> Pruefzeichen_Code(_text) Then VerifyRegKey = VerifyRegKey Or RegKeyVerifikation.Regkey_Falsches_Prüfzeichen

            _text = Replace(Request_Key, "-", "")
            ' Character 12 of the 12-character dashless request key is its check character; the
            ' eleven before it are the serial plus the program ID.
            PrüfZ = Mid(_text, _const_DriveSerial + 3 + 1, 1)
            _text = Left(_text, Len(_text) - 1)
            Dim _pruefsummeRequest As Integer = Pruefsumme_Code(_text)
            Try
                ' The first three answer characters are the request checksum in hex; a non-hex
                ' value throws and counts as a checksum failure.
                Dim pruefsummeAnswer As Integer = CInt("&H" & Mid(Answer_Key, 1, 3))
                If (_pruefsummeRequest - pruefsummeAnswer) <> 0 Then VerifyRegKey = VerifyRegKey Or RegKeyVerifikation.RegKey_Falsche_Prüfsumme
            Catch
                VerifyRegKey = VerifyRegKey Or RegKeyVerifikation.RegKey_Falsche_Prüfsumme
            End Try

            If PrüfZ <> Pruefzeichen_Code(_text) Then VerifyRegKey = VerifyRegKey Or RegKeyVerifikation.Regkey_Falsches_Prüfzeichen
            ' The first eight request characters must equal this machine's current padded drive
            ' serial.
            If Mid(_text, 1, _const_DriveSerial) <> LocalHarddriveSerial() Then VerifyRegKey = VerifyRegKey Or RegKeyVerifikation.RegKey_Nicht_für_dieses_Laufwerk


        Catch ex As Exception
            ' Any exception, such as from a key that is Nothing, collapses every partial result
            ' into GeneralError.
            Return RegKeyVerifikation.RegKey_GeneralError
        End Try

    End Function

    ''' <summary>
    ''' ermittelt die Restlaufzeit
    ''' </summary>
    ''' <param name="AnswerKey">Answerkey</param>
    ''' <returns>gibt 365 zurück, wenn der Generalschlüssel verwendet wird, sonst errechnet es die verbleibende Restlaufzeit</returns>
    Public Function TageRestlaufzeit(ByVal AnswerKey As String) As Integer
        If _GeneralKey <> "" And _GeneralKey = AnswerKey Then Return 365
        ' Days from now to the decoded expiry, truncated, and negative once the key has expired.
        Return (CDate(AblaufDatumAusAnswerKey(AnswerKey)).Subtract(Date.Now).Days)
    End Function

    ''' <summary>
    ''' ermittelt das Ablaufdatum des gelieferten Answerkeys
    ''' </summary>
    ''' <param name="Answer_Key">Answerkey</param>
    ''' <returns>gibt das um 365 Tage versetzte aktuelle Datum zurück, wenn der Generalschlüssel verwendet wird, sonst errechnet es das Ablaufdatum</returns>
    Public Function AblaufDatumAusAnswerKey(ByVal Answer_Key As String) As Date
        If _GeneralKey <> "" And _GeneralKey = Answer_Key Then Return CDate(Date.Now.AddDays(365))
        ' Reads the four day-count digits on either side of the dash: "1F34-E20K" gives 4E20 =
        ' 20000, and the result is the start date plus 20001 days.
        Return _StartDatum.AddDays(Convert.ToInt32(Answer_Key.Substring(CInt(_const_DriveSerial / 2) - 1, 1) & Answer_Key.Substring(CInt(_const_DriveSerial / 2) + 1, 3), _const_Hexadezimal) + 1)
    End Function

    ''' <summary>
    ''' Errechnet den Programcode aus einem Requestkey
    ''' </summary>
    ''' <param name="RequestKey">[in]Der Requestkey</param>
    ''' <returns>[out]Der ermittelte Programcode</returns>
    Public Function ProgrammIDAusRequestKey(ByVal RequestKey As String) As String
        If RequestKey.Length <> 14 Then Return ""
        ' The program ID is the three characters before the final check character, so
        ' 00AB-12CD-123X gives 123.
        Return Left(Right(RequestKey, 4), 3)
    End Function

#End Region

#Region " Private Methods "

    Private _StartDatum As New Date(1970, 1, 1)

    ''' <summary>
    ''' Builds an answer key for a given request key and expiry date by encoding the fields that
    ''' VerifyRegKey and AblaufDatumAusAnswerKey read back.
    ''' </summary>
    Function GetAnswerKeyForeign(ByVal foreignRequestKey As String, ByVal expirationDate As Date) As String

        Dim _EndDatum As Date = expirationDate

        foreignRequestKey = Replace(foreignRequestKey, "-", "", , , CompareMethod.Text)
        ' Checksum over the dashless request key without its check character, the same eleven
        ' characters that VerifyRegKey sums.
        Dim checkSumRequestKey As Integer = Pruefsumme_Code(foreignRequestKey.Substring(0, foreignRequestKey.Length - 1))

        'Ablaufdatum berechnen
        Dim counter As TimeSpan = _EndDatum.AddDays(-1) - _StartDatum
        Dim TempAnswer As String = Convert.ToString(checkSumRequestKey, _const_Hexadezimal).ToUpper
        TempAnswer &= Convert.ToString(counter.Days, _const_Hexadezimal).ToUpper ' Restlaufzeit
        TempAnswer &= Pruefzeichen_Code(TempAnswer)

        ' The 9-character form that VerifyRegKey accepts results only when the checksum has three
        ' hex digits and the day count has four, which puts the dash after the fourth character.
        Return TempAnswer.Insert(4, "-")

    End Function

#End Region


End Class
