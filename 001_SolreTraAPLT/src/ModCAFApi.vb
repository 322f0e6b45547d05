' Loads a package manager with an embedded public certificate and every file in the Bundles
' folder. It then uses that manager to open CAF files, which are ZIP archives holding exactly one
' entry, into Caf objects. It also queries them for ordered child devices and for the main sensor
' or control-point primitive block of a hardware point. IniPackages has to run before OpenCAF,
' because OpenCAF hands the module-level pPackageManager to the Caf constructor and that field
' stays Nothing until then. Failures are mostly logged through ErrHnd or shown in a message box
' and turned into an empty or Nothing result.
Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports SolreTra.Tools.Packaging
Imports SolreTra.Tools.Garvevex.Applications.Controllers
Imports SolreTra.Tools.Garvevex.Constants

Module ModCAFApi
#Region "Const"
    ''' <summary>
    ''' This path is evaluated once, when the module is first initialized.
    ''' </summary>
    ReadOnly BUNDLES_PATH As String = IO.Path.Combine(APP_DATA_FOLDER, "Bundles")
#End Region

#Region "Friend Variables"
    ''' <summary>
    ''' This manager is shared by every CAF opened through OpenCAF and is Nothing until IniPackages
    ''' runs.
    ''' </summary>
    Friend pPackageManager As PackageManager
#End Region

#Region "Friend Functions"
    ''' <summary>
    ''' Returns 0 when the certificate and all bundle files load, and -999 on the first exception. A
    ''' missing Bundles folder or one bad package stops the loop, so files after it stay unloaded
    ''' while the manager keeps those already loaded.
    ''' </summary>
    Friend Function IniPackages() As Integer
        Dim rtnValue As Integer = -99
        Try
            pPackageManager = New PackageManager()
            pPackageManager.LoadCertificate(New MemoryStream(My.Resources.CERT_controller_tools_public))

            For Each file In My.Computer.FileSystem.GetDirectoryInfo(BUNDLES_PATH).GetFiles
                pPackageManager.LoadPackage(file.FullName)
            Next

            rtnValue = 0
        Catch ex As Exception
            rtnValue = -999
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return rtnValue
    End Function

    Friend Function OpenCAF(ByVal fileName As String) As Caf
        Dim retCaf As Caf = Nothing
        ' File.OpenRead sits outside the Try, so a missing or locked file throws to the caller.
        ' The other failures end in a message box or log entry and a Nothing result.
        Using fileStream As Stream = File.OpenRead(fileName)
            Dim zip As ZipArchive = Nothing
            Try
                zip = New ZipArchive(fileStream, ZipArchiveMode.Read)
                ' An archive with zero or several entries is rejected, and only the single entry's
                ' stream is parsed as the CAF content.
                If zip.Entries.Count = 1 Then
                    Try
                        retCaf = New Caf(zip.Entries(0).Open(), pPackageManager)
                    Catch ex As Exception
                        ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)
                    End Try
                Else
                    MsgBox("This is not a CAF file", CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, MsgBoxStyle), "ERROR")
                    zip.Dispose()
                End If
            Catch ex As Exception
                MsgBox("This is not a ZIP/CAF file", CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, MsgBoxStyle), "ERROR")
            End Try
        End Using
        Return retCaf
    End Function

    Friend Function Get_ChildDevices(ByRef CafCaf As Caf) As List(Of SolreTra.Tools.Garvevex.Applications.Controllers.ChildDevice)
        ' The list starts empty, so an early exit or any failure returns an empty list. That
        ' includes a property value that cannot convert to Integer during sorting. Otherwise
        ' devices come back in ascending order of the integer value of property 2858.
        Dim ChildDevices As New List(Of ChildDevice)
        Try
            ' A Nothing Caf or a device without a sensor-actuator bus yields an empty list, not
            ' Nothing.
            If CafCaf Is Nothing Then Exit Try
            If CafCaf.Device.SensorActuatorBus Is Nothing Then Exit Try

            'https://stackoverflow.com/questions/6094750/sorting-a-generic-list-of-objects-alphabetically-based-on-one-property
            ChildDevices = CafCaf.Device.SensorActuatorBus.Devices.OrderBy(Function(d) CType(d.Object.Properties(CType(2858, AttributeSet)).Value, Integer)).ToList()

        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return ChildDevices
    End Function


    Friend Function Get_SensorPrimitiveBlock_Main(ByVal CafHwPt As HardwarePoint) As SensorPrimitiveBlock
        Dim rtnSensorPrimitiveBlock_Main As SensorPrimitiveBlock = Nothing
        Try
            If CafHwPt Is Nothing Then Exit Try

            ' Prefers a non-miscellaneous sensor whose instance equals the point's own object
            ' instance and whose SourceAttribute is PresentValue. For example, with mapped sensors
            ' of instances 3 and 7 and a point of instance 7, the instance-7 sensor wins.
            rtnSensorPrimitiveBlock_Main = CafHwPt.MappedSensors.Where(
                Function(sp) Not sp.IsMiscellaneousSensor AndAlso
                             sp.Instance = CafHwPt.Object.Instance AndAlso
                             sp.SourceAttribute = AttributeSet.PresentValue).FirstOrDefault
            ' The fallback drops the instance match. For a point of instance 9 in the same case,
            ' the first qualifying sensor in list order, instance 3, is returned, or Nothing if
            ' none uses PresentValue.
            If rtnSensorPrimitiveBlock_Main Is Nothing Then
                rtnSensorPrimitiveBlock_Main = CafHwPt.MappedSensors.Where(
                    Function(sp) Not sp.IsMiscellaneousSensor AndAlso
                                 sp.SourceAttribute = AttributeSet.PresentValue).FirstOrDefault
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return rtnSensorPrimitiveBlock_Main
    End Function

    Friend Function Get_ControlPointPrimitiveBlock_Main(ByVal CafHwPt As HardwarePoint) As ControlPointPrimitiveBlock
        Dim rtnControlPointPrimitiveBlock_Main As ControlPointPrimitiveBlock = Nothing
        Try
            If CafHwPt Is Nothing Then Exit Try

            ' Uses the same two-step choice as the sensor lookup, but over mapped control points
            ' and matching DestinationAttribute instead of SourceAttribute.
            rtnControlPointPrimitiveBlock_Main = CafHwPt.MappedControlPoints.Where(
                Function(cpp) Not cpp.IsMiscellaneousControlPoint AndAlso
                              cpp.Instance = CafHwPt.Object.Instance AndAlso
                              cpp.DestinationAttribute = AttributeSet.PresentValue).FirstOrDefault
            ' Without an instance match, the first non-miscellaneous control point whose
            ' DestinationAttribute is PresentValue is taken, or Nothing if there is none.
            If rtnControlPointPrimitiveBlock_Main Is Nothing Then
                rtnControlPointPrimitiveBlock_Main = CafHwPt.MappedControlPoints.Where(
                    Function(cpp) Not cpp.IsMiscellaneousControlPoint AndAlso
                                  cpp.DestinationAttribute = AttributeSet.PresentValue).FirstOrDefault
            End If
        Catch ex As Exception
            ErrHnd(MethodBase.GetCurrentMethod.ReflectedType.FullName, MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return rtnControlPointPrimitiveBlock_Main
    End Function
#End Region

End Module
