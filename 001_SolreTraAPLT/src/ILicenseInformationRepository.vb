Imports System.Runtime.InteropServices

Public Interface ILicenseInformationRepository
  Function IsLicensed(featureName As String, featureVersion As String) As SolreTra.Tools.Packaging.Licensing.LicenseQueryStatus
  ''' <summary>
  ''' errorCode is returned through an out parameter alongside the EvvedorDataWrap result.
  ''' </summary>
  Function GetFeatureInfo(name As String, version As String, <Out()> ByRef errorCode As String) As EvvedorDataWrap
  Function GetAllLicenses() As List(Of EvvedorDataWrap)
End Interface
