' Answers ILicenseSource queries by delegating to a license repository. Failures are logged with
' Serilog instead of propagating: a single check reports Unlicensed, and the full list comes back
' empty. Each repository entry in the full list is mapped to a LicenseQueryResult by its licensed
' state and days to expiry.
Imports SolreTra.Tools.Garvevex.Utility.License
Imports SolreTra.Tools.Packaging.Licensing
Imports Serilog

Public Class LicenseInformationService
    Implements ILicenseSource
    Private Shared _instance As LicenseInformationService

    Private ReadOnly _repo As ILicenseInformationRepository
    Private Const FeatureName As String = "APLT"

    Friend Sub New(repo As ILicenseInformationRepository)
        _repo = repo
    End Sub

    ''' <summary>
    ''' Creates one shared instance backed by LicenseInformationRepository on the first call and
    ''' returns it afterward. The Friend constructor lets a different repository be supplied
    ''' instead.
    ''' </summary>
    Friend Shared Function getInstance() As LicenseInformationService
        If _instance Is Nothing Then
            _instance = New LicenseInformationService(New LicenseInformationRepository())
        End If

        Return _instance
    End Function

    Friend Function CheckLicense(license As LicenseRequirement) As LicenseQueryStatus
        Try
            Return _repo.IsLicensed(license.FeatureName, license.FeatureVersion)
        Catch ex As Exception
            Log.Error($"An Error occurred getting the license status for feature: {license.FeatureName} - Version: {license.FeatureVersion}", ex)
            Return LicenseQueryStatus.Unlicensed
        End Try
    End Function

    Private Function ILicenseSource_CheckLicense(license As LicenseRequirement) As LicenseQueryStatus Implements ILicenseSource.CheckLicense
        Return CheckLicense(license)
    End Function

    Public Function _GetAllLicenses() As List(Of EvvedorDataWrap)
        Dim licenses As New List(Of EvvedorDataWrap)
        Try
            licenses = _repo.GetAllLicenses()
        Catch ex As Exception
            Log.Error("An Error occurred getting the license status", ex)
        End Try

        Return licenses
    End Function

    Friend Function GetAllLicenses() As IEnumerable(Of LicenseQueryResult)
        Dim licenses As New List(Of LicenseQueryResult)

        Dim allLicenses = _GetAllLicenses()
        For Each license In allLicenses
            ' Licensed wins. Otherwise a negative DaysExpires, meaning at least a full day past
            ' expiry, maps to LostLicense, and anything else, including 0, maps to NotRecognized.
            If license.IsLicensed Then
                licenses.Add(New LicenseQueryResult(New LicenseRequirement(license.FeatureName, license.FeatureVersion), LicenseQueryStatus.Licensed))
            ElseIf license.DaysExpires < 0 Then
                licenses.Add(New LicenseQueryResult(New LicenseRequirement(license.FeatureName, license.FeatureVersion), LicenseQueryStatus.LostLicense))
            Else
                licenses.Add(New LicenseQueryResult(New LicenseRequirement(license.FeatureName, license.FeatureVersion), LicenseQueryStatus.NotRecognized))
            End If
        Next

        Return licenses
    End Function

    Private Function ILicenseSource_GetAllLicenses() As IEnumerable(Of LicenseQueryResult) Implements ILicenseSource.GetAllLicenses
        Return GetAllLicenses()
    End Function
End Class
