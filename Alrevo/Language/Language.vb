''' <summary>
''' Keeps the current interface language and turns numeric text IDs into localized strings from
''' embedded resources. The selected language is picked from the current culture or given
''' explicitly, and it names the resource set that GetResMan opens anew for each lookup. The
''' single-ID LoadText does the lookup, replaces missing or empty entries with a marker, and turns
''' "/n" into line breaks. The other overloads build on it to fill %1 and %2, strip colons or
''' collect a range of IDs. Only the SelectedLanguage setter raises LanguageChanged; the
''' constructors and SetLanguage change the field without raising it.
''' </summary>
Public Class Language
    Public Enum eLanguages
        English
        German
        Dutch
        Italian
        French
        Spanish
        Portuguese
        Czech
        Swedish
        Finnish
        Norwegian
        Danish
        Russian
        Polish
        Turkish
        Catalan
        Icelandic
        PortugueseBR
        Hungarian
        Japanese
    End Enum

    ''' <summary>
    ''' Raised with the new value on every set, even when the value equals the current one.
    ''' </summary>
    Public Event LanguageChanged(ByVal NewLang As eLanguages)

    Private m_SelectedLanguage As eLanguages
    Public Property SelectedLanguage() As eLanguages
        Get
            Return m_SelectedLanguage
        End Get
        Set(ByVal Value As eLanguages)
            m_SelectedLanguage = Value
            RaiseEvent LanguageChanged(Value)
        End Set
    End Property

    Sub New()
        Dim LCName As String
        ' Only the two-letter code is used, so regional cultures such as de-AT and de-CH both map
        ' to German; Portuguese is the only language that looks further.
        LCName = System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName
        Select Case LCName
            Case "cs"
                m_SelectedLanguage = eLanguages.Czech
            Case "da"
                m_SelectedLanguage = eLanguages.Danish
            Case "nl"
                m_SelectedLanguage = eLanguages.Dutch
            Case "en"
                m_SelectedLanguage = eLanguages.English
            Case "fi"
                m_SelectedLanguage = eLanguages.Finnish
            Case "fr"
                m_SelectedLanguage = eLanguages.French
            Case "de"
                m_SelectedLanguage = eLanguages.German
            Case "it"
                m_SelectedLanguage = eLanguages.Italian
            ' The Bokmål and Nynorsk codes both map to the single Norwegian member.
            Case "nb", "nn"
                m_SelectedLanguage = eLanguages.Norwegian
            Case "pl"
                m_SelectedLanguage = eLanguages.Polish
            Case "pt"
                ' Only the exact culture name pt-BR selects the Brazilian set; pt-PT and any other
                ' pt culture get Portuguese.
                If System.Globalization.CultureInfo.CurrentCulture.Name = "pt-BR" Then
                    m_SelectedLanguage = eLanguages.PortugueseBR
                Else
                    m_SelectedLanguage = eLanguages.Portuguese
                End If
            Case "ru"
                m_SelectedLanguage = eLanguages.Russian
            Case "es"
                m_SelectedLanguage = eLanguages.Spanish
            Case "sv"
                m_SelectedLanguage = eLanguages.Swedish
            Case "tr"
                m_SelectedLanguage = eLanguages.Turkish
            Case "ca"
                m_SelectedLanguage = eLanguages.Catalan
            Case "hu"
                m_SelectedLanguage = eLanguages.Hungarian
            Case "ja"
                m_SelectedLanguage = eLanguages.Japanese
            ' No case matches Icelandic's "is", so an Icelandic culture falls back to English
            ' here; Icelandic can only be chosen explicitly.
            Case Else
                m_SelectedLanguage = eLanguages.English
        End Select
    End Sub

    Sub New(ByVal SelLanguage As eLanguages)
        m_SelectedLanguage = SelLanguage
    End Sub

    Private Function GetResMan() As System.Resources.ResourceManager
        Dim ResMan As System.Resources.ResourceManager
        Dim LangName As String
        Try
            ' The base name joins the enum member name to "Alrevo.", so every member name must
            ' match an embedded resource name. Renaming a member breaks its text lookup.
            LangName = "Alrevo." & System.Enum.GetName(GetType(eLanguages), m_SelectedLanguage)
        Catch ex As Exception
            LangName = "Alrevo.English"
        End Try

        ' A new ResourceManager is built per call, so a language change applies on the next lookup
        ' with no cache to reset.
        ResMan = New System.Resources.ResourceManager(LangName, System.Reflection.Assembly.GetExecutingAssembly)
        Return ResMan
    End Function

    Function LoadText(ByVal ResID As Long) As String
        Dim ResMan As System.Resources.ResourceManager
        ResMan = GetResMan()

        Dim ret As String
        Try
            ' The key is "str" plus the decimal ID, so ID 42 reads "str42".
            ret = ResMan.GetString("str" & ResID.ToString)
        Catch ex As Exception
            ret = "### error loading text " & ResID.ToString & " ###"
        End Try

        ' A missing key and an empty entry both yield the same marker, for example "### error
        ' loading text 42 ###", so callers never receive Nothing or an empty string.
        If IsNothing(ret) Then
            ret = "### error loading text " & ResID.ToString & " ###"
        ElseIf ret = "" Then
            ret = "### error loading text " & ResID.ToString & " ###"
        End If

        ret = ret.Replace("/n", vbCrLf)

        Return ret
    End Function

    Function LoadText(ByVal ResID As Long, ByVal Param1 As String) As String
        Dim buffer As String
        buffer = LoadText(ResID)
        ' The base lookup runs first, so a marker text has no %1 and passes through unchanged.
        buffer = buffer.Replace("%1", Param1)

        Return buffer
    End Function

    Function LoadText(ByVal ResID As Long, ByVal Param1 As String, ByVal Param2 As String) As String
        Dim buffer As String
        buffer = LoadText(ResID)
        buffer = buffer.Replace("%1", Param1)
        ' %1 is replaced before %2, so any "%2" inside Param1 is also replaced by Param2.
        buffer = buffer.Replace("%2", Param2)
        Return buffer
    End Function

    ' Load a range of strings into a list
    Function LoadText(ByVal ResID1 As Long, ByVal ResID2 As Long) As System.Collections.Generic.List(Of String)
        Dim i As Long
        Dim ll As New System.Collections.Generic.List(Of String)
        Dim buffer As String

        ll.Clear()
        ' Both bounds are inclusive, so IDs 10 to 12 give three strings. If ResID1 is greater than
        ' ResID2, the list comes back empty.
        For i = ResID1 To ResID2
            buffer = LoadText(i)
            ll.Add(buffer)
        Next
        Return ll
    End Function

    Function LoadText(ByVal ResID As Long, ByVal RemoveColon As Boolean) As String
        Dim buffer As String
        buffer = LoadText(ResID)
        ' Every colon is removed, not just a trailing one, so "Name: a:b" becomes "Name a b"
        ' without the colons.
        If RemoveColon Then buffer = buffer.Replace(":", "")
        Return buffer
    End Function

    Function LoadText() As System.Collections.IDictionaryEnumerator
        Dim ResMan As System.Resources.ResourceManager
        ResMan = GetResMan()
        Dim Rs As System.Resources.ResourceSet
        ' This uses CurrentCulture, not the selected enum value's culture. With tryParents set, it
        ' falls back to parent cultures, and the enumerator yields every key/value pair in the
        ' set.
        Rs = ResMan.GetResourceSet(System.Globalization.CultureInfo.CurrentCulture, True, True)
        Return Rs.GetEnumerator
    End Function

    Function GetLanguageArray() As String()
        ' Names come back ordered by value, 0 to 19, so an index into this array equals the enum
        ' value.
        Return System.Enum.GetNames(GetType(eLanguages))
    End Function

    Sub SetLanguage(ByVal LanguageName As String)
        ' Enum.Parse is case-sensitive and throws on an unknown name. LanguageChanged is not
        ' raised here.
        m_SelectedLanguage = CType(System.Enum.Parse(GetType(eLanguages), LanguageName), eLanguages)
    End Sub

End Class
