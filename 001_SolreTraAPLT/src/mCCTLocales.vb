''' <summary>
''' Maps CCT locale numbers to enum members, display names and language/country codes.
''' GetLocaleString builds a display name from the member name, and GetCCTLocales and
''' GetCCTLocales_Integer list the members with those names. GetCCTLocale works back from a number,
''' or from a short code such as "enUS" or a display name. GetLocaleInfo gives the short code
''' together with its language and country parts. Errors show a message box through ErrHnd, and the
''' functions then return Unknown or empty results.
''' </summary>
Public Module mCCTLocales

  ''' <summary>
  ''' The locale numbers are not contiguous. 0 stands for Unknown and is the only member that is not
  ''' positive, which the list functions use to filter it out.
  ''' </summary>
  Public Enum CCTLocales
    Unknown = 0
    Czech_CzechRepublic = 1
    Chinese_China = 2
    Dutch_Netherlands = 5
    English_UnitedStates = 7
    French_France = 10
    German_Germany = 13
    Italian_Italy = 17
    Japanese_Japan = 18
    NorwegianBokmal_Norway = 20
    Polish_Poland = 22
    Portuguese_Brazil = 23
    Russian_RussianFederation = 25
    Spanish_Spain = 28
    Swedish_Sweden = 29
  End Enum

  ''' <summary>
  ''' As GetLocaleInfo fills it, Country is upper case, Language is lower case, and LocaleString is
  ''' Language followed by Country with no separator.
  ''' </summary>
  Public Structure LocaleInfo
    Public Language As String
    Public Country As String
    Public LocaleString As String
  End Structure

  ''' <summary>
  ''' Turns the member name into display text by replacing the underscore with " (" and appending
  ''' ")". For example, 7 gives "English_UnitedStates" and then "English (UnitedStates)". Unknown
  ''' has no underscore and stays "Unknown". The cast does not reject a number with no member, so
  ''' ToString returns its digits, e.g. 3 gives "3".
  ''' </summary>
  Public Function GetLocaleString(ByVal LocaleID As Integer) As String
    Dim ReturnVal As String = CCTLocales.Unknown.ToString
    Try
      Dim CCTLocaleEnum As CCTLocales
      Dim CCTLocale As String
      Try
        CCTLocaleEnum = CCTLocales.Unknown
        CCTLocaleEnum = CType(LocaleID, CCTLocales)
      Catch ex As Exception
      End Try
      CCTLocale = CCTLocaleEnum.ToString
      If InStr(CCTLocale, "_") > 0 Then CCTLocale = Replace(CCTLocale, "_", " (", 1, -1) & ")"
      ReturnVal = CCTLocale
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
    End Try
    Return ReturnVal
  End Function

  ''' <summary>
  ''' Enum.GetValues returns the members sorted by value, so entries are added in ascending order.
  ''' The test locale &gt; 0 drops Unknown (0) unless WithUnknown is set.
  ''' </summary>
  Public Function GetCCTLocales(
                               ByVal WithUnknown As Boolean
                                ) As Dictionary(Of CCTLocales, String)
    Dim ReturnVal As Dictionary(Of CCTLocales, String) = New Dictionary(Of CCTLocales, String)
    Try
      For Each locale As CCTLocales In [Enum].GetValues(GetType(CCTLocales))
        If WithUnknown OrElse locale > 0 Then ReturnVal.Add(locale, GetLocaleString(locale))
      Next
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
    End Try
    Return ReturnVal
  End Function

  ''' <summary>
  ''' Builds the same list as GetCCTLocales, but keyed by the plain Integer value instead of the
  ''' enum.
  ''' </summary>
  Public Function GetCCTLocales_Integer(
                               ByVal WithUnknown As Boolean
                               ) As Dictionary(Of Integer, String)
    Dim ReturnVal As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    Try
      For Each locale As CCTLocales In [Enum].GetValues(GetType(CCTLocales))
        If WithUnknown OrElse locale > 0 Then ReturnVal.Add(locale, GetLocaleString(locale))
      Next
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
    End Try
    Return ReturnVal
  End Function

  ''' <summary>
  ''' The cast does not validate, so an ID with no member comes back as that number rather than as
  ''' Unknown.
  ''' </summary>
  Public Function GetCCTLocale(ByVal LocaleID As Integer) As CCTLocales
    Dim ReturnVal As CCTLocales = CCTLocales.Unknown
    Try
      ReturnVal = CType(LocaleID, CCTLocales)
    Catch ex As Exception
    End Try
    Return ReturnVal
  End Function

  ''' <summary>
  ''' Matches without regard to case against both the short code and the display text from
  ''' GetLocaleString, so "ENUS", "enUS" and "English (UnitedStates)" all give English_UnitedStates.
  ''' Unmatched text gives Unknown. Nothing throws on ToUpper, which is caught and reported, and
  ''' also gives Unknown.
  ''' </summary>
  Public Function GetCCTLocale(ByVal LocaleString As String) As CCTLocales
    Dim ReturnVal As CCTLocales = CCTLocales.Unknown
    Try
      Select Case LocaleString.ToUpper
        Case "csCZ".ToUpper, UCase(GetLocaleString(CCTLocales.Czech_CzechRepublic)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.Czech_CzechRepublic
        Case "deDE".ToUpper, UCase(GetLocaleString(CCTLocales.German_Germany)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.German_Germany
        Case "enUS".ToUpper, UCase(GetLocaleString(CCTLocales.English_UnitedStates)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.English_UnitedStates
        Case "esES".ToUpper, UCase(GetLocaleString(CCTLocales.Spanish_Spain)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.Spanish_Spain
        Case "frFR".ToUpper, UCase(GetLocaleString(CCTLocales.French_France)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.French_France
        Case "itIT".ToUpper, UCase(GetLocaleString(CCTLocales.Italian_Italy)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.Italian_Italy
        Case "jaJP".ToUpper, UCase(GetLocaleString(CCTLocales.Japanese_Japan)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.Japanese_Japan
        Case "nbNO".ToUpper, UCase(GetLocaleString(CCTLocales.NorwegianBokmal_Norway)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.NorwegianBokmal_Norway
        Case "nlNL".ToUpper, UCase(GetLocaleString(CCTLocales.Dutch_Netherlands)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.Dutch_Netherlands
        Case "plPL".ToUpper, UCase(GetLocaleString(CCTLocales.Polish_Poland)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.Polish_Poland
        Case "ptBR".ToUpper, UCase(GetLocaleString(CCTLocales.Portuguese_Brazil)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.Portuguese_Brazil
        Case "ruRU".ToUpper, UCase(GetLocaleString(CCTLocales.Russian_RussianFederation)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.Russian_RussianFederation
        Case "svSE".ToUpper, UCase(GetLocaleString(CCTLocales.Swedish_Sweden)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.Swedish_Sweden
        Case "zhCN".ToUpper, UCase(GetLocaleString(CCTLocales.Chinese_China)) : ReturnVal = SolreTra.APLT.mCCTLocales.CCTLocales.Chinese_China
      End Select
    Catch ex As Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
    End Try
    Return ReturnVal
  End Function

  ''' <summary>
  ''' LocaleString here uses the same short codes that GetCCTLocale(String) accepts, so passing it
  ''' back returns the same member for each listed locale. Unknown and unlisted values give three
  ''' empty strings.
  ''' </summary>
  Public Function GetLocaleInfo(ByVal LocaleEnumID As CCTLocales) As LocaleInfo
    Dim ReturnVal As LocaleInfo
    ReturnVal = New LocaleInfo
    Try
      Select Case LocaleEnumID
        Case CCTLocales.Chinese_China : ReturnVal.Country = "CN" : ReturnVal.Language = "zh" : ReturnVal.LocaleString = "zhCN"
        Case CCTLocales.Czech_CzechRepublic : ReturnVal.Country = "CZ" : ReturnVal.Language = "cs" : ReturnVal.LocaleString = "csCZ"
        Case CCTLocales.Dutch_Netherlands : ReturnVal.Country = "NL" : ReturnVal.Language = "nl" : ReturnVal.LocaleString = "nlNL"
        Case CCTLocales.English_UnitedStates : ReturnVal.Country = "US" : ReturnVal.Language = "en" : ReturnVal.LocaleString = "enUS"
        Case CCTLocales.French_France : ReturnVal.Country = "FR" : ReturnVal.Language = "fr" : ReturnVal.LocaleString = "frFR"
        Case CCTLocales.German_Germany : ReturnVal.Country = "DE" : ReturnVal.Language = "de" : ReturnVal.LocaleString = "deDE"
        Case CCTLocales.Italian_Italy : ReturnVal.Country = "IT" : ReturnVal.Language = "it" : ReturnVal.LocaleString = "itIT"
        Case CCTLocales.Japanese_Japan : ReturnVal.Country = "JP" : ReturnVal.Language = "ja" : ReturnVal.LocaleString = "jaJP"
        Case CCTLocales.NorwegianBokmal_Norway : ReturnVal.Country = "NO" : ReturnVal.Language = "nb" : ReturnVal.LocaleString = "nbNO"
        Case CCTLocales.Polish_Poland : ReturnVal.Country = "PL" : ReturnVal.Language = "pl" : ReturnVal.LocaleString = "plPL"
        Case CCTLocales.Portuguese_Brazil : ReturnVal.Country = "BR" : ReturnVal.Language = "pt" : ReturnVal.LocaleString = "ptBR"
        Case CCTLocales.Russian_RussianFederation : ReturnVal.Country = "RU" : ReturnVal.Language = "ru" : ReturnVal.LocaleString = "ruRU"
        Case CCTLocales.Spanish_Spain : ReturnVal.Country = "ES" : ReturnVal.Language = "es" : ReturnVal.LocaleString = "esES"
        Case CCTLocales.Swedish_Sweden : ReturnVal.Country = "SE" : ReturnVal.Language = "sv" : ReturnVal.LocaleString = "svSE"
        Case Else : ReturnVal.Language = "" : ReturnVal.Country = "" : ReturnVal.LocaleString = ""
      End Select
    Catch ex As System.Exception
      ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message)
    End Try
    Return ReturnVal
  End Function

#Region " Error Handling "
  ''' <summary>
  ''' Shows the error text with the type and method names in a message box and returns normally,
  ''' leaving the caller's default result in place.
  ''' </summary>
  Private Sub ErrHnd(ByVal txt1 As String, ByVal Method As String, ByVal Message As String)
    MsgBox("Error: '" & Message & "'" & vbCrLf & "in " & txt1 & "\" & Method)
  End Sub
#End Region

End Module
