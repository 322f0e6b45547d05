' ILicenseSource that answers from fixed settings rather than a repository. It gives either one
' status for every requirement, or Licensed for one feature name only.
Imports SolreTra.Tools.Packaging.Licensing

Public Class TrivialLicenseSource
    Implements ILicenseSource

    Private ReadOnly QueryStatus As LicenseQueryStatus
    Private ReadOnly SingleFeatureName As String

    Public Sub New(status As LicenseQueryStatus)
        QueryStatus = status
    End Sub

    Public Sub New(featureName As String)
        QueryStatus = LicenseQueryStatus.Licensed
        SingleFeatureName = featureName
    End Sub

    Public Function CheckLicense(requirement As LicenseRequirement) As LicenseQueryStatus Implements ILicenseSource.CheckLicense
        ' When a single feature name is set, any other name gets NotRecognized. The status-only
        ' constructor leaves the name Nothing, so every requirement gets the fixed status.
        If SingleFeatureName IsNot Nothing AndAlso Not requirement.FeatureName = SingleFeatureName Then
            Return LicenseQueryStatus.NotRecognized
        End If

        Return QueryStatus
    End Function

    Public Function GetAllLicenses() As IEnumerable(Of LicenseQueryResult) Implements ILicenseSource.GetAllLicenses
        Return Nothing
    End Function
End Class
