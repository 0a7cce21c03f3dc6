Imports System.Security.Cryptography

Namespace Tools
' ****************************************************
' Globaler Modul für die Registrierungsinformationen
' ****************************************************
Public Class Reg
    ' Dienst-GUIDs (bleiben immer gleich)
    Private Shared InstallGuid As String = "080daff2-2732-4b84-9be9-acae94b4099c"
    Private Shared RegGuid As String = "96aa2b4e-885b-4437-9a75-7ec82176c133"

    ' ----------------------------------------------------------------------------------------------------
    ' =================== Registrierung prüfen ===========================================================
    ' ----------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Code überprüfen
    ''' </summary>
    ''' <param name="Regname">Eingabename</param>
    ''' <returns>Code nach Formel 4.0</returns>
    Public Shared Function CheckCode40(ByVal Regname As String) As String
        ' An empty name yields "", and the Boolean overload rejects an empty name on its own.
        If Regname = "" Then Return ""
        Dim strCheckcode As String
        Dim intLength As Integer
        Dim intLenght2 As Integer
        Dim vArray() As Object
        Dim tmp As String
        Dim i As Integer
        Dim lngAddition As Double
        Dim strJahr As String
        Dim intDay As Integer

        'Registriername in ein Char-Array umwandeln
        tmp = Regname
        intLength = tmp.Length

        ' The array is 1-based, and slot 0 stays unused.
        ReDim vArray(intLength)
        For i = 1 To intLength
            ' Each character becomes its Asc value plus 7 as the name is consumed from the left.
            vArray(i) = Left(tmp, 1)
            vArray(i) = Asc(vArray(i)) + 7
            tmp = Right(tmp, intLength - i)
        Next

        'Länge des Namens ermitteln
        'Jede seiner Stellen mit der Nummer des Buchstaben verrechnen
        If intLength <= 18 Then
            intLenght2 = intLength
        Else
            intLenght2 = 18
        End If

        lngAddition = 0

        For i = 1 To intLength
            If i <= 18 Then
                ' Integer division, so positions 1 to 18 add 0, 1, 1, 2, 2 and so on up to 9.
                vArray(i) = vArray(i) + i \ 2
                vArray(i) = vArray(i) ^ 5
                vArray(i) = vArray(i) * intLenght2 + (5 ^ intLenght2 + 2)
                lngAddition = lngAddition + vArray(i)
            Else
                lngAddition = lngAddition + vArray(i)
            End If
        Next

        'jetzt das Jahr des Sonnenaufgangs anhängen
        intDay = Len(lngAddition.ToString)
        ' The first three digits of the sum form the middle group and the rest form the last
        ' group. A sum of 1234567 would give "DL4.0-123-4567".
        strJahr = Left(lngAddition.ToString, 3)
        strCheckcode = Right(lngAddition.ToString, intDay - 3)

        Return "DL4.0-" & strJahr & "-" & strCheckcode
    End Function

    Public Shared Function CheckCode40(ByVal Regname As String, ByVal Regcode As String) As Boolean
        'Leere Registriernamen sind ungültig!
        If Regname = "" Then Return False
        If Regcode = CheckCode40(Regname) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Code überprüfen
    ''' </summary>
    ''' <param name="Regname">Eingabename</param>
    ''' <returns>Code nach Formel 5.0</returns>
    Public Shared Function CheckCode50(ByVal Regname As String) As String
        Dim strIRQ As String = "Yes, here you're right ;-) Please respect my work and do not release a keygen, just one key. "
        strIRQ &= "Btw, Reflector is lame to crack an application, isn't it?"
        Dim strCheckcode As String
        Dim strJahr As String
        Dim intLengthArray As Integer
        Dim dblSum As Double
        Dim i As Integer
        Dim vArray() As Double

        ' Regname einlesen
        If Regname = "" Then Return ""
        ' Unlike 4.0, the array is 0-based, with offset 9 and i \ 3 as the position term.
        ReDim vArray(Regname.Length - 1)
        For i = 0 To Regname.Length - 1
            vArray(i) = Asc(Regname.Substring(i, 1)) + 9
        Next
        'Länge des Namens ermitteln
        'Jede seiner Stellen mit der Nummer des Buchstaben verrechnen
        If Regname.Length <= 18 Then
            intLengthArray = Regname.Length
        Else
            intLengthArray = 18
        End If

        dblSum = 0

        For i = 0 To Regname.Length - 1
            ' Indices 0 to 18 take the power step, so up to 19 characters are transformed while
            ' the multiplier stays capped at 18.
            If i <= 18 Then
                vArray(i) = vArray(i) + i \ 3
                vArray(i) = vArray(i) ^ 5
                vArray(i) = vArray(i) * intLengthArray + (5 ^ intLengthArray + 3)
                dblSum = dblSum + vArray(i)
            Else
                dblSum = dblSum + vArray(i)
            End If
        Next

        ' jetzt das Jahr des Sonnenaufgangs anhängen
        strJahr = dblSum.ToString.Substring(0, 3)
        ' Same split as 4.0: the first three digits, then the rest.
        strCheckcode = dblSum.ToString.Substring(3)

        ' Endergebnis übergeben
        Return "DL5.0-" & strJahr & "-" & strCheckcode

    End Function

    ''' <summary>
    ''' Nachsehen, ob Registriernamen und Checkcode zusammenpassen
    ''' </summary>
    ''' <returns>True, wenn OK</returns>
    Public Shared Function CheckCode50(ByVal Regname As String, ByVal Regcode As String) As Boolean
        ' Leere Registriernamen sind ungültig!
        If Regname = "" Then Return False
        ' The stored code must equal the full generated string, prefix and dashes included.
        If Regcode = CheckCode50(Regname) Then
            Return True
        Else
            Return False
        End If
    End Function

    ' ----------------------------------------------------------------------------------------------------
    ' =================== Daten abrufen =================================================================
    ' ----------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Liest den Registriernamen aus
    ''' </summary>
    ''' <returns>Registriernamen</returns>
    Public Shared Function GetRegName() As String
        Return Settings.GetString("Start", "Name", "")
    End Function

    ''' <summary>
    ''' Liest den Registriercode aus
    ''' </summary>
    ''' <returns>Registriercode</returns>
    Public Shared Function GetRegCode() As String
        Return Settings.GetString("Start", "Code", "")
    End Function

    ''' <summary>
    ''' Liest den Registriernamen für unregistrierte Versionen aus
    ''' </summary>
    ''' <returns>Registriernamen</returns>
    Public Shared Function GetUnregisteredName() As String
        Return Common.lngDLL.LoadText(6002)
    End Function

    ''' <summary>
    ''' Liest den Registriercode für unregistrierte Versionen aus
    ''' </summary>
    ''' <returns>Registriercode</returns>
    Public Shared Function GetUnregisteredCode() As String
        Return Common.lngDLL.LoadText(6003)
    End Function

    ''' <summary>
    ''' Speichert den Registriernamen
    ''' </summary>
    ''' <param name="Regname">Registriernamen</param>
    Public Shared Sub SetRegName(ByVal Regname As String)
        Settings.SaveString("Start", "Name", Regname)
    End Sub

    ''' <summary>
    ''' Speichert den Registriercode
    ''' </summary>
    ''' <param name="Regcode">Registriercode</param>
    Public Shared Sub SetRegCode(ByVal Regcode As String)
        Settings.SaveString("Start", "Code", Regcode)
    End Sub

    ''' <summary>
    ''' Registriert das Programm mit den gegebenen Daten
    ''' </summary>
    ''' <param name="Regname">Registriernamen</param>
    ''' <param name="Regcode">Registriercode</param>
    ''' <returns>True im Erfolgsfall, False bei fehlgeschlagener Registrierung</returns>
    Public Shared Function SetRegistration(ByVal Regname As String, ByVal Regcode As String) As Boolean
        ' Eingabe kontrollieren
        Regname = Regname.Trim
        ' Both values are trimmed before checking and are stored trimmed.
        Regcode = Regcode.Trim

        ' Registriernamen und -code überprüfen
        If CheckCode50(Regname, Regcode) Then
            ' Checkcode nach neuer Formel überprüfen
            Settings.SaveString("Start", "Name", Regname)
            Settings.SaveString("Start", "Code", Regcode)
            ' Storing RegGuid keeps CheckRegistration from clearing the code just saved.
            Settings.SaveString("Start", "RegGuid", RegGuid)
            ' Registriert
            Return CheckRegistration()
        Else
            ' Nicht registriert
            Return False
        End If
    End Function

    ' ----------------------------------------------------------------------------------------------------
    ' =================== Blacklist prüfen ===============================================================
    ' ----------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Prüft, ob das Programm registriert ist
    ''' </summary>
    ''' <returns>True, wenn registriert, sonst False</returns>
    Public Shared Function CheckRegistration() As Boolean
        ' Nur die alten Registrierinformationen übernehmen, wenn noch die interne ID stimmt. ansonsten heißt das, die Exe wurde von XP auf Vista kopiert oder ähnliches.
        If Settings.GetString("Start", "InstallGuid", ("")) = InstallGuid Then
            ' A differing RegGuid counts as stale only when InstallGuid matches. The name is kept
            ' and only the code is cleared.
            If Not (Settings.GetString("Start", "RegGuid", ("")) = RegGuid) Then
                SetRegCode("")
            End If
        End If

        ' A cleared code never matches, since generated codes always start with "DL5.0-".
        ' Common.IsRegistered is updated below as a side effect.
        If IsBlacklisted(GetRegCode()) Then
            SetRegCode("")
        End If
        ' IsRegistered abrufen
        Common.IsRegistered = CheckCode50(GetRegName, GetRegCode)
        ' Ebenfalls den aktuellen Status des Programms zurückgeben
        Return Common.IsRegistered
    End Function

    ''' <summary>
    ''' Prüft, ob der Registriercode gesperrt ist
    ''' </summary>
    ''' <param name="Regcode">Registriercode</param>
    ''' <returns>True, wenn gesperrt, sonst False</returns>
    Public Shared Function IsBlacklisted(ByVal Regcode As String) As Boolean
        ' The list is rebuilt on every call. Matching is exact and case-sensitive against the code
        ' as stored.
        Dim blacklist As New List(Of String)
        ' Alle gesperrten Regcodes einfügen
        blacklist.Add("DL5.0-485-1745400250")
        blacklist.Add("DL5.0-235-6476196294")
        blacklist.Add("DL5.0-310-1435507326")
        blacklist.Add("DL5.0-794-53019336420")
        blacklist.Add("DL5.0-244-0762886040")
        blacklist.Add("DL5.0-310-4403585972")
        blacklist.Add("DL5.0-191-32452039369")
        blacklist.Add("DL5.0-319-0158898004")
        blacklist.Add("DL5.0-362-4052038815")
        blacklist.Add("DL5.0-802-05538000522")
        blacklist.Add("DL5.0-239-4109441471")
        blacklist.Add("DL5.0-225-8743509385")
        blacklist.Add("DL5.0-101-6932623328")

        Return blacklist.Contains(Regcode)
    End Function
End Class
End Namespace
