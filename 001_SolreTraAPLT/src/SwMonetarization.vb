' Checks software licenses through a licensing proxy and turns the results into status objects,
' day counts, a table of installed licenses and a per-package verdict. Before querying,
' GetLicenseStatus, IsLicensed and GetLicenseDatatable check the signing certificate of the
' assembly that holds LicenseManagerProxy. Expiry values arrive as strings that are "NEVER",
' "UNKNOWN" or a count of seconds since 1970-01-01 UTC, and several helpers convert them to
' DateTime. GetPackageLicenseStatus reads a table shaped like the one GetLicenseDatatable builds.
' Failures are passed to ErrHnd and the caller gets a neutral default instead of an exception.
Imports Evvedor.Common.Dto.Services.DataContracts
Imports Evvedor.Mlda
Imports System.Globalization
Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates

Friend Module SwMonetarization

    ''' <summary>
    ''' Returns a LicenseStatus that is never Nothing. Each early exit leaves IsValid False and puts
    ''' the reason in Message. Expiry fields are filled only after the proxy reports the feature as
    ''' Licensed or not, and only when GetAllLicenses has a row matching both name and version.
    ''' </summary>
    Friend Function GetLicenseStatus(ByVal FeatureName As String, ByVal FeatureVersion As String) As LicenseStatus
        Dim _return As New LicenseStatus

        Try
            ' The signature check reads the file the proxy type was loaded from, not a fixed path,
            ' so it checks the library actually in use.
            Dim fullPath = Assembly.GetAssembly(GetType(LicenseManagerProxy)).Location

            'IL_MLDA controls the certification
            'current MLDA v2.1 -> V2.0.0.4
            'previous MLDA v2.0 -> V2.0.0.3
            'APLT recognized only: V2.0.0.4
            'if (file.v.. > APLT.accepted_version) it could be accepted only with a subsequent version APLT update

            Try
                ' A file with no Authenticode signature, or one that cannot be read, ends up in
                ' the Catch below with the "Can't get certificate" message.
                Using cert As X509Certificate = X509Certificate.CreateFromSignedFile(fullPath)
                    If cert Is Nothing Then
                        _return.Message = "EvveDor file is not signed"
                        Return _return
                    End If
                    ' Equals on X509Certificate compares issuer and serial number, so a file
                    ' signed with any other certificate fails here.
                    Using reqCert As New X509Certificate(My.Resources.CERT_EvvedorMldaDll)
                        If Not reqCert.Equals(cert) Then
                            _return.Message = "EvveDor file signature doesn't match the requested signature" & vbNewLine
                            Return _return
                        End If
                    End Using
                End Using
            Catch ex As Exception
                _return.Message = "Can't get certificate from EvveDor file"
                Return _return
            End Try


            'parameters check
            If String.IsNullOrEmpty(FeatureName) = True Then
                _return.Message = "FeatureName is empty"
                Return _return
            End If
            If String.IsNullOrEmpty(FeatureVersion) = True Then
                _return.Message = "FeatureVersion is empty"
                Return _return
            End If


            'INSTALLATION: Evvedor.Mlda.dll has to be signed
            Dim pxy = New LicenseManagerProxy

#Region " modern EvveDor "
            ' Name and version are sent unchanged. Any status other than Licensed, including a
            ' Nothing reply, gives IsValid False without a message.
            Dim req = New LicenseStatusRequest() With {.FeatureName = FeatureName, .FeatureVersion = FeatureVersion}
            Dim reportErr = False
            Try
                Dim resp = pxy.IsLicensed(req)
                If resp IsNot Nothing Then
                    If resp.LicenseStatus = EnuLicenseStatus.Licensed Then
                        _return.IsValid = True
                    Else
                        _return.IsValid = False
                    End If
                Else
                    _return.IsValid = False
                End If

            Catch ex As Exception
                reportErr = True
                _return.IsValid = False
                ' An exception whose message is exactly "205" is reported as the service not
                ' running. Any other exception text is appended after "Licensing Error: ".
                Select Case ex.Message
                    Case "205"
                        _return.Message = _return.Message & "The licensing service seems to be not running"
                    Case Else
                        _return.Message = _return.Message & "Licensing Error: " & ex.Message
                End Select
            End Try
            ' After a proxy failure the method stops here, so GetAllLicenses is not called against
            ' a service that just failed.
            If reportErr = True Then Return _return

            'just for reporting
            Dim listItems As IEnumerable(Of LicenseListItem) = From l In pxy.GetAllLicenses
                                                               Where l.FeatureName = FeatureName AndAlso l.FeatureVersion = FeatureVersion
            ' Licensing itself is already decided at this point. The loop below only fills
            ' ExpiresNever and ExpireDateUtc from the matching rows.
            If listItems Is Nothing OrElse listItems.Count = 0 Then Return _return

            For Each item In listItems
                ' If several rows match, the flags add up: any "NEVER" sets ExpiresNever, and the
                ' last numeric expiry wins for ExpireDateUtc.
                Select Case UCase(item.Expires)
                    Case "NEVER" ' This feature does not expire
                        _return.ExpiresNever = True
                        Continue For
                    Case "UNKNOWN" 'This can be shown when no past or current license is installed
                        Continue For
                    Case Else
                        Try
                            Dim ul As Long = Long.MinValue
                            ' A non-numeric value fails TryParse and leaves ExpireDateUtc at its
                            ' previous value, Date.MinValue by default.
                            If Long.TryParse(item.Expires, NumberStyles.Integer, pculEnUS, ul) Then
                                ' The value is in seconds and one second is 10,000,000 ticks. For
                                ' example, 86400 adds 864,000,000,000 ticks, which gives
                                ' 1970-01-02 00:00. A value out of range throws, and the empty
                                ' Catch swallows it.
                                _return.ExpireDateUtc = New DateTime(New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).Ticks + ul * 10000000)
                            End If
                        Catch ex As Exception
                        End Try

                End Select
            Next
#End Region


        Catch ex As Exception
            ' ErrHnd is given the declaring type name, the method name and the message. _return
            ' still goes back with whatever it held when the exception occurred.
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return _return
    End Function
    Friend Function DaysValid(value As LicenseStatus) As Int64
        Dim retVal As Long = 0
        Try
            If value Is Nothing Then Exit Try
            If value.IsValid = False Then Exit Try
            If value.ExpiresNever = True Then
                retVal = UInt32.MaxValue
                Exit Try
            End If

            If value.ExpireDateUtc > Date.UtcNow Then
                ' DateDiff counts whole days from now until the expiry. Math.Max keeps the result
                ' from going below 0.
                retVal = Math.Max(0, DateDiff(DateInterval.Day, Date.UtcNow, value.ExpireDateUtc))

            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Maps a license type code to display text, ignoring case. An unknown code gives "", and
    ''' Nothing throws in ToUpper, which also gives "" after logging.
    ''' </summary>
    Private Function GetLicenseTypeDescr(ByVal LicenseType As String) As String
        Dim _return As String = ""

        Try

            Select Case LicenseType.ToUpper
                Case "COMMERCE"
                    _return = "Commercial License"
                Case "DEMO"
                    _return = "Sales Demo License"
                Case "TRIAL"
                    _return = "Sales Trial License"
                Case "TECH"
                    _return = "Technician License"
                Case "GRACE"
                    _return = "Grace (Emergency) License"
                Case Else
            End Select

        Catch ex As Exception
            _return = ""
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return _return
    End Function
    ''' <summary>
    ''' Same pattern as GetLicenseTypeDescr, applied to the status strings from the licensing
    ''' service.
    ''' </summary>
    Private Function GetLicenseStatusDescr(ByVal LicenseStatus As String) As String
        Dim _return As String = ""

        Try

            Select Case LicenseStatus.ToUpper
                Case "UNLICENSED"
                    _return = "Not Licensed"
                Case "LICENSED"
                    _return = "Licensed"
                Case "EXPIRED"
                    _return = "Expired"
                Case "INVALID"
                    _return = "Invalid"
                Case Else
            End Select

        Catch ex As Exception
            _return = ""
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return _return
    End Function
    ''' <summary>
    ''' "NEVER" and "UNKNOWN" both give Date.MinValue, so the result alone cannot tell them apart.
    ''' GetLicenseDatatable stores the raw string alongside it for that reason.
    ''' </summary>
    Private Function GetExpiryDateFromString(ByVal ExpiryDate As String) As DateTime
        Dim _return As DateTime = Date.MinValue

        Try

            Select Case ExpiryDate.ToUpper
                Case "NEVER" ' This feature does not expire
                Case "UNKNOWN" ' This can be shown when no past or current license is installed
                Case Else
                    'number of seconds since 1970
                    _return = GetDateTimeFromLong(ExpiryDate)

            End Select

        Catch ex As Exception
            _return = Date.MinValue
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return _return
    End Function
    ''' <summary>
    ''' The ticks built here have no DateTimeKind, even though the value is measured from the UTC
    ''' epoch.
    ''' </summary>
    Private Function GetDateTimeFromLong(ByVal DateLong As Long) As DateTime
        Dim _return As DateTime

        Try

            Dim _loUnixEpoch As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
            Dim _lo As Long = _loUnixEpoch.Ticks
            ' Uses the same seconds-to-ticks conversion as GetLicenseStatus: DateLong * 10,000,000
            ' is added to the epoch's ticks. An overflow or an out-of-range date falls back to
            ' Date.MinValue.
            _return = New DateTime(_lo + (DateLong * 10000000))

        Catch ex As Exception
            _return = Date.MinValue
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return _return
    End Function
    ''' <summary>
    ''' An overload by parameter type: a numeric string is parsed to Long and passed to the Long
    ''' version. Anything else gives Date.MinValue.
    ''' </summary>
    Private Function GetDateTimeFromLong(ByVal DateString As String) As DateTime
        Dim _return As DateTime = Date.MinValue

        Try

            ' IsNumeric also accepts forms such as decimals that Long.Parse rejects. Those throw,
            ' and the Catch turns them into Date.MinValue.
            If IsNumeric(DateString) Then
                _return = GetDateTimeFromLong(Long.Parse(DateString))
            End If

        Catch ex As Exception
            _return = Date.MinValue
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return _return
    End Function
    ''' <summary>
    ''' Passes when the startup-folder Evvedor.Mlda.dll has a chain that verifies. If it does not, the
    ''' check falls back to comparing the loaded library's signer with the embedded certificate.
    ''' </summary>
    Private Function IsValidCertificate() As Boolean
        ' Starts True, but every path below sets it again, and any exception ends as False.
        Dim bIsValid As Boolean = True

        Try

            'check its file signature
            Dim _signed As X509Certificate = X509Certificate.CreateFromSignedFile(System.IO.Path.Combine(Application.StartupPath(), "Evvedor.Mlda.dll"))
            Dim _signed2 As X509Certificate2 = New X509Certificate2(_signed)
            ' Verify builds and checks the chain of the signer of the Evvedor.Mlda.dll file in the
            ' startup folder, using the machine's trust settings.
            bIsValid = _signed2.Verify()

            If bIsValid = False Then
                ' In the fallback, the loaded assembly's signer must equal the embedded
                ' certificate resource. This is the same test GetLicenseStatus uses.
                bIsValid = True
                Dim fullPath = Assembly.GetAssembly(GetType(LicenseManagerProxy)).Location

                Try
                    Using cert As X509Certificate = X509Certificate.CreateFromSignedFile(fullPath)
                        If cert Is Nothing Then
                            bIsValid = False
                        End If
                        Using reqCert As New X509Certificate(My.Resources.CERT_EvvedorMldaDll)
                            If Not reqCert.Equals(cert) Then
                                bIsValid = False
                            End If
                        End Using
                    End Using
                Catch ex As Exception
                    bIsValid = False
                End Try
            End If

        Catch ex As Exception
            bIsValid = False
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return bIsValid
    End Function
    ''' <summary>
    ''' Returns True only when the certificate check passes and the service answers Licensed. Every
    ''' other status leaves the False default, and a Nothing reply throws on the status read and is
    ''' logged.
    ''' </summary>
    Public Function IsLicensed(ByVal FeatureName As String, ByVal FeatureVersion As String) As Boolean
        Dim bIsLicensed As Boolean = False

        Try

            If SwMonetarization.IsValidCertificate() = True Then

                Dim pxy = New LicenseManagerProxy
                Dim req = New LicenseStatusRequest() With {.FeatureName = FeatureName, .FeatureVersion = FeatureVersion}
                Dim reply As LicenseStatusResponse = pxy.IsLicensed(req)

                Select Case reply.LicenseStatus
                    Case EnuLicenseStatus.Licensed
                        bIsLicensed = True
                    Case EnuLicenseStatus.Unlicensed
                        bIsLicensed = False
                End Select
            End If

        Catch ex As Exception
            bIsLicensed = False
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return bIsLicensed
    End Function
    ''' <summary>
    ''' Builds a typed table with one row per feature name and version from GetAllLicenses. It
    ''' returns Nothing when the certificate check fails or any step throws, so callers must handle
    ''' Nothing.
    ''' </summary>
    Public Function GetLicenseDatatable() As Utils_DS.LicenseDataTable
        Dim Dt As Utils_DS.LicenseDataTable = Nothing

        Try
            If SwMonetarization.IsValidCertificate() = True Then

                Dim pxy = New LicenseManagerProxy
                Dt = New Utils_DS.LicenseDataTable
                Dim lds = pxy.GetAllLicenses

                Dim dr As Utils_DS.LicenseRow = Nothing
                Dim bExists As Boolean = False

                For Each item As LicenseListItem In lds

                    bExists = False
                    ' The lookup by FeatureName and FeatureVersion merges duplicates. A later item
                    ' with the same pair overwrites the descriptive columns of the earlier row.
                    dr = Dt.FindByFeatureNameFeatureVersion(item.FeatureName, item.FeatureVersion)
                    If dr Is Nothing = True Then
                        dr = Dt.NewLicenseRow()
                        With dr
                            .FeatureName = item.FeatureName
                            .FeatureVersion = item.FeatureVersion
                        End With
                        ' Despite its name, the flag is True when the row is new and not yet in
                        ' the table.
                        bExists = True
                    End If

                    With dr
                        .ProductName = item.ProductName
                        .LicenseType = item.LicenseType
                        .LicenseTypeDescr = GetLicenseTypeDescr(item.LicenseType)
                        .Status = item.Status
                        .StatusDescr = GetLicenseStatusDescr(item.Status)
                        .ExpiryString = item.Expires
                        .ExpiryDate = GetExpiryDateFromString(item.Expires)
                    End With

                    ' Only new rows are added, because a found row is already attached and its
                    ' edits apply in place.
                    If bExists = True Then Dt.Rows.Add(dr)
                    ' AcceptChanges after each item leaves every row Unchanged, which keeps the
                    ' row state consistent with the CurrentRows views in GetPackageLicenseStatus.
                    Dt.AcceptChanges()
                Next

            Else
                Dt = Nothing
                ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, "Invalid Certificate", False)

            End If

        Catch ex As Exception
            Dt = Nothing
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try

        Return Dt
    End Function
    ''' <summary>
    ''' The result is Invalid for missing input or an error. Otherwise it is Licensed if any
    ''' required feature name has a row with status Licensed, Expired if one is present with any
    ''' other status, and Missing if none is present. Feature versions are ignored.
    ''' </summary>
    Friend Function GetPackageLicenseStatus(ByVal installedLicense As Utils_DS.LicenseDataTable, ByVal controllerPackage As FieldControllerPackage) As EnuPackageLicenseStatus
        Dim _return As EnuPackageLicenseStatus = EnuPackageLicenseStatus.Invalid
        Try
            ' An empty table and a Nothing table are both treated as Invalid, not Missing.
            If installedLicense Is Nothing OrElse installedLicense.Rows.Count = 0 Then Return _return
            If controllerPackage Is Nothing Then Return _return

            'now we get the feature requirements array into controllerPackage.Licenses and installedLicense look
            'for a matching combination
            'doubt: 1 aplication license only with the last version
            'lookin' for apl version grater or equal then license installed version there was a license issued
            'off.solutions/off.tools. are grandfathered given the case, checking only ?.FeatureName, apl version doesn't matter there
            'this routine is very very usefull: used also in OptiView packages loading

            For Each requiredLicense As String In controllerPackage.Licenses
                ' The filter is a DataView row filter expression, so single quotes in the name are
                ' doubled to keep the string literal intact. The match on 'Licensed' is exact, so
                ' the status text must match that case.
                Dim lrv As DataView = New DataView(p_InstalledLicense, "FeatureName = '" & Replace(requiredLicense, "'", "''") & "' AND Status = 'Licensed'", "FeatureVersion", DataViewRowState.CurrentRows)
                If lrv IsNot Nothing AndAlso lrv.Count > 0 Then
                    _return = EnuPackageLicenseStatus.Licensed
                    Exit For
                End If
            Next
            If _return <> EnuPackageLicenseStatus.Licensed Then
                'what about Expired? > as above order by FeatureVersion but then filtering by FeatureName only
                For Each requiredLicense As String In controllerPackage.Licenses
                    ' This second pass drops the status condition, so any installed row for a
                    ' required name counts as Expired, whatever its status is.
                    Dim lrv As DataView = New DataView(p_InstalledLicense, "FeatureName = '" & Replace(requiredLicense, "'", "''") & "'", "FeatureVersion", DataViewRowState.CurrentRows)
                    If lrv IsNot Nothing AndAlso lrv.Count > 0 Then
                        _return = EnuPackageLicenseStatus.Expired
                        Exit For
                    End If
                Next
            End If
            ' Reached only when neither pass found a row, because _return still holds its starting
            ' Invalid value.
            If _return <> EnuPackageLicenseStatus.Licensed And _return <> EnuPackageLicenseStatus.Expired Then
                'means REALLY missing :)
                _return = EnuPackageLicenseStatus.Missing
            End If

        Catch ex As Exception
            _return = EnuPackageLicenseStatus.Invalid
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
        End Try
        Return _return
    End Function

    ''' <summary>
    ''' Carries the result of GetLicenseStatus. When IsValid is False, Message holds the reason, and
    ''' ExpireDateUtc stays Date.MinValue unless a numeric expiry was found.
    ''' </summary>
    Friend Class LicenseStatus
        Public Property IsValid As Boolean = False
        Public Property ExpireDateUtc As Date = Date.MinValue
        ''' <summary>
        ''' Converts the stored expiry to local time. If the conversion throws, the method returns
        ''' the fallback 1970-01-01 instead.
        ''' </summary>
        Public Function ExpireDate() As Date
            Dim _internal As Date = New Date(1970, 1, 1)
            Try
                _internal = ExpireDateUtc.ToLocalTime
            Catch ex As Exception
                ErrHnd(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, False)
            End Try
            Return _internal
        End Function
        Public Property ExpiresNever As Boolean = False
        Public Property Message As String = ""
    End Class
    ''' <summary>
    ''' Stored as Byte, and Invalid is set apart at 99 from the three meaningful states 0 to 2.
    ''' </summary>
    Friend Enum EnuPackageLicenseStatus As Byte
        Licensed = 0
        Expired = 1
        Missing = 2
        Invalid = 99
    End Enum

End Module
