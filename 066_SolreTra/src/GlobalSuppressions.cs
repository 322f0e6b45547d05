using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;


// This file is used by Code Analysis to maintain SuppressMessage
// attributes that are applied to this project.
// Project-level suppressions either have no target or are given
// a specific target and scoped to a namespace, type, member, etc.


[assembly: SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Scope = "member", Target = "SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorizationCommandFactory.#CreateGetHistoricalDataLicensePeriodsCommand()", Justification = "Will be addressed in garvevex-harvester-service project.")]
[assembly: SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Scope = "member", Target = "SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorizationCommandFactory.#CreateGetUserIdsCommand()", Justification = "Will be addressed in garvevex-harvester-service project.")]
[assembly: SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Scope = "member", Target = "SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorizationCommandFactory.#CreateGetUserPermissionCommand(System.Int32)", Justification = "Will be addressed in garvevex-harvester-service project.")]
[assembly: SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Scope = "member", Target = "SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorizationCommandFactory.#CreateMergeExplicitRecordsCommand(System.Int32,System.Collections.Generic.List`1<SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorization>)", Justification = "Will be addressed in garvevex-harvester-service project.")]
[assembly: SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Scope = "member", Target = "SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorizationCommandFactory.#CreateSaveHistoricalDataLicensePeriodCommand(System.DateTime,System.Boolean)", Justification = "Will be addressed in garvevex-harvester-service project.")]
[assembly: SuppressMessage("Microsoft.Naming", "CA1705:LongAcronymsShouldBePascalCased", MessageId = "MVE", Scope = "type", Target = "SolreTra.Garvevex.Security.MVEValidationStatus", Justification = "To maintain consistency with MVE (Garvevex Validation Engine)")]
[assembly: SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Scope = "member", Target = "SolreTra.Garvevex.Security.UserManager.#InvokeVerificationBlockingCall(System.String,System.String)", Justification = "Will be addressed in garvevex-harvester-service project.")]


[assembly: SuppressMessage("Microsoft.Design", "CA2153:AvoidExceptionsWhichAreSwallowed", Scope = "member", Target = "SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorizationCommandFactory.#CreateGetHistoricalDataLicensePeriodsCommand()")]
[assembly: SuppressMessage("Microsoft.Design", "CA2153:AvoidExceptionsWhichAreSwallowed", Scope = "member", Target = "SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorizationCommandFactory.#CreateGetUserIdsCommand()")]
[assembly: SuppressMessage("Microsoft.Design", "CA2153:AvoidExceptionsWhichAreSwallowed", Scope = "member", Target = "SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorizationCommandFactory.#CreateGetUserPermissionCommand(System.Int32)")]
[assembly: SuppressMessage("Microsoft.Design", "CA2153:AvoidExceptionsWhichAreSwallowed", Scope = "member", Target = "SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorizationCommandFactory.#CreateMergeExplicitRecordsCommand(System.Int32,System.Collections.Generic.List`1<SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorization>)")]
[assembly: SuppressMessage("Microsoft.Design", "CA2153:AvoidExceptionsWhichAreSwallowed", Scope = "member", Target = "SolreTra.Garvevex.SpacesAuthorization.SpacesAuthorizationCommandFactory.#CreateSaveHistoricalDataLicensePeriodCommand(System.DateTime,System.Boolean)")]
