' Answers license questions for a feature name and version by asking a shared LicenseManagerProxy
' and caching the answers. Three shared caches serve separate questions: yes/no licensing,
' detailed feature information and the full license list. All instances of the class share them.
' Every lookup runs under the same lock, so cache reads, proxy calls and cache writes happen one
' thread at a time, and a cached entry is reused only while its CacheExpirationTime is later than
' the current time.
Imports System.Runtime.InteropServices
Imports Evvedor.Mlda
Imports Evvedor.Common.Dto.Services.DataContracts
Imports Evvedor.Common.Dto.Services
Imports SolreTra.Tools.Packaging.Licensing

Public Class LicenseInformationRepository
    Implements ILicenseInformationRepository

#Region "Static Data Members"

    ''' <summary>
    ''' Single lock object guarding all three caches, held across the proxy calls too.
    ''' </summary>
    Private Shared ReadOnly licenseWriter As Object = New Object()
    Private Shared ReadOnly ManagerInstance As New LicenseManagerProxy
    Private Shared _allLicenseCache As New List(Of EvvedorDataWrap)
    Private Shared ReadOnly _licenseCache As New Dictionary(Of Tuple(Of String, String), EvvedorDataWrap)
    Private Shared ReadOnly _licenseFeatureCache As New Dictionary(Of Tuple(Of String, String), EvvedorDataWrap)

#End Region

    Public Function IsLicensed(featureName As String, featureVersion As String) As LicenseQueryStatus _
        Implements ILicenseInformationRepository.IsLicensed
        Dim key = New Tuple(Of String, String)(featureName, featureVersion)
        Dim value As EvvedorDataWrap = Nothing
        SyncLock licenseWriter
            ' A missing or Nothing entry, or one whose expiration has passed, falls through to a
            ' fresh proxy query whose result overwrites the old entry.
            If _licenseCache.TryGetValue(key, value) _
            AndAlso value?.CacheExpirationTime > DateTime.Now Then
                Return If(value.IsLicensed, LicenseQueryStatus.OK, LicenseQueryStatus.NotLicensed)
            End If

            Dim request As New LicenseStatusRequest With {.FeatureName = featureName, .FeatureVersion = featureVersion}

            ' Unlike in GetFeatureInfo, proxy exceptions are not caught here; they reach the
            ' caller and leave the cache untouched.
            Dim response = ManagerInstance.IsLicensed(request)
            'for now, FeatureState.LIC_TRUE is the only state we consider it licensed.
            '1 = FeatureState.LIC_TRUE
            Dim licensed = (response.LicenseStatus = 1)

            _licenseCache(key) = EvvedorWrapper.Wrap(key, licensed)
            Return If(licensed, LicenseQueryStatus.OK, LicenseQueryStatus.NotLicensed)
        End SyncLock
    End Function

    Public Function GetFeatureInfo(name As String, version As String, <Out> ByRef errorCode As String) As EvvedorDataWrap _
        Implements ILicenseInformationRepository.GetFeatureInfo
        Dim key = New Tuple(Of String, String)(name, version)
        ' Set before the cache check, so a cache hit always reports an empty error code, even when
        ' the cached entry came from a failed query.
        errorCode = ""
        Dim value As EvvedorDataWrap = Nothing
        SyncLock licenseWriter
            If _licenseFeatureCache.TryGetValue(key, value) _
            AndAlso value?.CacheExpirationTime > DateTime.Now Then
                Return value
            End If

            Dim request As New GetFeatureInfoRequest With {
                    .Features = {
                        New Feature With {
                        .Name = name,
                        .Version = version
                    }
                }
                }
            Dim responseList As IEnumerable(Of FeatureInfo)

            Try
                responseList = ManagerInstance.GetFeatureInfo(request)
            Catch ex As Exception
                ' A failed query becomes an empty result, so the method still returns, and caches,
                ' the placeholder built below.
                errorCode = ex.Message
                responseList = Enumerable.Empty(Of FeatureInfo)()
            End Try

            Dim licenseList = responseList _
                .Select(Function(info) EvvedorWrapper.Wrap(info)).ToList()
            Dim availableLicenses = licenseList.FindAll(Function(feature) feature.IsLicensed)
            ' Picks, in order: the licensed feature with the most DaysExpires (e.g. 30 over 10);
            ' else the first returned feature even if it is unlicensed; else a new unlicensed
            ' entry whose ExpirationDate is 15 seconds ahead.
            Dim licenseToBeUsed = If(If(availableLicenses _
                    .OrderByDescending(Function(feature) feature.DaysExpires).FirstOrDefault,
                    licenseList.FirstOrDefault),
                    New EvvedorDataWrap() With {.FeatureName = name, .FeatureVersion = version, .IsLicensed = False,
                                              .ExpirationDate = DateTime.Now.AddSeconds(15)})

            _licenseFeatureCache(key) = licenseToBeUsed
            Return licenseToBeUsed
        End SyncLock
    End Function

    Friend Overloads Function GetAllLicenses() As List(Of EvvedorDataWrap)
        SyncLock licenseWriter
            ' Freshness is judged by the first entry only. An empty list gives Nothing from
            ' FirstOrDefault, so the comparison is not True and the list is reloaded.
            If _allLicenseCache.FirstOrDefault?.CacheExpirationTime > DateTime.Now Then
                Return _allLicenseCache.ConvertAll(Function(cachedDataWrap) _
                                                       New EvvedorDataWrap(
                                                       cachedDataWrap))
            End If
            ' A new list replaces the old one rather than being cleared.
            _allLicenseCache = New List(Of EvvedorDataWrap)
            Dim licensesResponse = ManagerInstance.GetAllLicenses()
            For Each license In licensesResponse
                _allLicenseCache.Add(EvvedorWrapper.Wrap(license, True))
            Next

            ' Callers get new EvvedorDataWrap objects built from the cached ones, not the cached
            ' entries themselves.
            Return _allLicenseCache.ConvertAll(Function(cachedDataWrap) _
                    New EvvedorDataWrap(
                    cachedDataWrap))
        End SyncLock
    End Function

    ''' <summary>
    ''' Explicit interface member that forwards to the Friend GetAllLicenses, so interface callers
    ''' get the same caching and copying.
    ''' </summary>
    Private Overloads Function ILicenseInformationRepository_GetAllLicenses() As List(Of EvvedorDataWrap) _
        Implements ILicenseInformationRepository.GetAllLicenses
        Return GetAllLicenses()
    End Function
End Class
