' Turns license records from a service into EvvedorDataWrap objects that carry licensed state,
' expiry and a cache deadline. The two DTO-based Wrap overloads read a status string, convert the
' expiry text to a DateTime and then derive DaysExpires from it. The tuple overload skips expiry
' entirely. Every Wrap sets CacheExpirationTime, so an unlicensed result goes stale much sooner
' than a licensed one.
Imports Evvedor.Common.Dto.Services.DataContracts

''' <summary>
''' License state for one feature, built from service data by EvvedorWrapper.
''' </summary>
Public Class EvvedorDataWrap
    Public Property FeatureName As String
    Public Property FeatureDescription As String
    Public Property FeatureVersion As String
    Public Property IsLicensed As Boolean
    Public Property ExpirationDate As DateTime
    Public Property DaysExpires As Integer
    Public Property CacheExpirationTime As DateTime

    Public Shared ReadOnly Property SctFeatureName As String
        Get
            Return "SCT"
        End Get
    End Property

    ''' <summary>
    ''' Returns an entry with only the base feature name set, so IsLicensed is False and the dates
    ''' and DaysExpires keep their defaults.
    ''' </summary>
    Public Shared Function GetBaseLicense() As EvvedorDataWrap
        Dim baseLicense = New EvvedorDataWrap With {.FeatureName = SctFeatureName}
        Return baseLicense
    End Function

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copy constructor that copies all seven instance properties from the given entry.
    ''' </summary>
    Public Sub New(wrap As EvvedorDataWrap)
        FeatureName = wrap.FeatureName
        FeatureDescription = wrap.FeatureDescription
        FeatureVersion = wrap.FeatureVersion
        IsLicensed = wrap.IsLicensed
        ExpirationDate = wrap.ExpirationDate
        DaysExpires = wrap.DaysExpires
        CacheExpirationTime = wrap.CacheExpirationTime
    End Sub
End Class

Friend Module EvvedorWrapper
    Friend Function Wrap(dto As LicenseListItem, Optional shortCache As Boolean = False) As EvvedorDataWrap
        ' Only a "Licensed" status, in any case, counts as licensed; any other text means not
        ' licensed, and a null Status throws.
        Dim isLicensed = dto.Status.Equals("Licensed", StringComparison.OrdinalIgnoreCase)
        ' shortCache forces a 15-second cache lifetime, even for a licensed feature.
        Dim result = New EvvedorDataWrap With {
                .FeatureName = dto.FeatureName,
                .FeatureDescription = dto.FeatureDescription,
                .FeatureVersion = dto.FeatureVersion,
                .IsLicensed = isLicensed,
                .ExpirationDate = GetFeatureExpireDate(dto.Expires),
                .CacheExpirationTime = If(shortCache, DateTime.Now.AddSeconds(15), GetCacheExpirationTime(isLicensed))
            }

        SetDaysExpires(result)

        Return result
    End Function

    Friend Function Wrap(featureInfo As FeatureInfo) As EvvedorDataWrap
        Dim isLicensed = featureInfo.Status.Equals("Licensed", StringComparison.OrdinalIgnoreCase)
        Dim result = New EvvedorDataWrap With {
            .FeatureName = featureInfo.FeatureName,
            .FeatureVersion = featureInfo.FeatureVersion,
            .IsLicensed = isLicensed,
            .ExpirationDate = GetFeatureExpireDate(featureInfo.ExpiredOn),
            .CacheExpirationTime = GetCacheExpirationTime(isLicensed)
        }

        SetDaysExpires(result)

        Return result
    End Function

    ''' <summary>
    ''' Builds an entry from a (feature, version) pair with no expiry data, so ExpirationDate stays
    ''' MinValue and DaysExpires stays 0.
    ''' </summary>
    Public Function Wrap(featureVersion As Tuple(Of String, String), isLicensed As Boolean) As EvvedorDataWrap
        Dim feature = featureVersion.Item1
        Dim version = featureVersion.Item2
        Dim result = New EvvedorDataWrap With {
                .FeatureName = feature,
                .FeatureVersion = version,
                .IsLicensed = isLicensed,
                .CacheExpirationTime = GetCacheExpirationTime(isLicensed)
            }

        Return result
    End Function

    Private Sub SetDaysExpires(data As EvvedorDataWrap)
        If data.IsLicensed Then
            ' Days truncates toward zero, so 36 hours left gives 1 and an expiry 12 hours past
            ' gives 0; only a full day past gives a negative value. Unlicensed entries keep 0.
            Dim timeSpanToExpiration = data.ExpirationDate.Subtract(DateTime.UtcNow)
            data.DaysExpires = timeSpanToExpiration.Days
        End If
    End Sub

    ''' <summary>
    ''' Null, empty or "Unknown" gives MinValue and "Never" gives MaxValue. Anything else must be
    ''' whole Unix seconds, or Long.Parse throws.
    ''' </summary>
    Private Function GetFeatureExpireDate(expiresOnValue As String) As DateTime
        If String.IsNullOrEmpty(expiresOnValue) OrElse expiresOnValue.Equals("Unknown", StringComparison.OrdinalIgnoreCase) Then
            Return DateTime.MinValue
        End If
        If expiresOnValue.Equals("Never", StringComparison.OrdinalIgnoreCase) Then
            Return DateTime.MaxValue
        End If
        Dim uTimeStamp = Long.Parse(expiresOnValue)

        Dim expireDate = ParseDateTimeFromUnixTimestamp(uTimeStamp)
        Return expireDate
    End Function

    Private Function ParseDateTimeFromUnixTimestamp(ByVal unixTimestamp As Long) As DateTime
        Dim startDate As New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)
        ' Adds the seconds, converted to minutes, to the UTC epoch. For example, 86400 yields one
        ' day after the epoch.
        Dim dtDateTime = startDate.AddMinutes(TimeSpan.FromSeconds(unixTimestamp).TotalMinutes)
        Return dtDateTime
    End Function

    Private Function GetCacheExpirationTime(isLicensed As Boolean) As DateTime
        ' Licensed results are cached for 15 minutes and unlicensed ones for 15 seconds, counted
        ' from local time.
        Return If(isLicensed, DateTime.Now.AddMinutes(15), DateTime.Now.AddSeconds(15))
    End Function
End Module
