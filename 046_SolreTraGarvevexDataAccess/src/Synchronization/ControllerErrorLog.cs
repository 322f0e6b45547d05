using System;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess.Synchronization
{
    /// <summary>
    /// Reads a controller's error log to explain a failed download. Each log entry is itself a
    /// GarvevexList. Two entry layouts are tried, core asset first, then G3.
    /// </summary>
    public static class ControllerErrorLog
    {
        /// <summary>
        /// Error code that marks the log entry for a failed instance creation.
        /// </summary>
        private const int ErrorLog_CreateMessageFailed = 94;

        private delegate uint? GetErrorCodeFromObject(object errorObject);
        private delegate void GetLSBAndMSB(object majorObject, object minorObject, out uint msb, out uint lsb);

        /// <summary>
        /// Returns a short error message describing the download error.
        /// </summary>
        public static string DetermineDownloadError(GarvevexList logEntries)
        {
            // The G3 layout is tried only when the core asset layout finds no match. If neither
            // matches, the generic message is returned. The enum casts print the member name, or
            // the bare number when no member has that value.
            return DetermineCoreAssetDownloadError(logEntries, out uint bacoidClassId, out uint instanceNumber, out uint classId, out uint status, out uint attribute)
                || DetermineG3DownloadError(logEntries, out bacoidClassId, out instanceNumber, out classId, out status, out attribute)
                  ? $"Failed instance creation of bacoid {bacoidClassId}:{instanceNumber} class id = {(ClassId)classId}({classId}) status = {(Status)status}({status}) attribute = {(ClassAttr)attribute}({attribute}).".ToString() 
                  : "Unable to determine the cause for the failure.";
        }

        private static bool DetermineCoreAssetDownloadError(GarvevexList logEntries, out uint bacoidClassId, out uint instanceNumber, out uint classId, out uint status, out uint attribute)
        {
            // Core asset layout: the error code is the element id of a GarvevexEnum at position 3.
            // The OID halves are at positions 4 and 5, and position 4 holds the MSB.
            return DetermineDownloadErrorHelper(logEntries, 3,
                                                x => ((x is GarvevexEnum) ? (uint)((GarvevexEnum)x).ElementId : (uint?)null),
                                                4, 5,
                                                (object majorObject, object minorObject, out uint msb, out uint lsb) =>
                                                {
                                                    msb = Convert.ToUInt32(majorObject);
                                                    lsb = Convert.ToUInt32(minorObject);
                                                },
                                                out bacoidClassId, out instanceNumber, out classId, out status, out attribute);
        }

        private static bool DetermineG3DownloadError(GarvevexList logEntries, out uint bacoidClassId, out uint instanceNumber, out uint classId, out uint status, out uint attribute)
        {
            // G3 layout: the error code is any convertible value at position 5. The OID halves are
            // at positions 6 and 7, and position 7 holds the MSB. Convert.ToUInt32 throws for
            // values it cannot convert, such as a negative number.
            return DetermineDownloadErrorHelper(logEntries, 5,
                                                x => ((x is IConvertible) ? Convert.ToUInt32(x) : (uint?)null),
                                                6, 7,
                                                (object majorObject, object minorObject, out uint msb, out uint lsb) =>
                                                {
                                                    msb = Convert.ToUInt32(minorObject);
                                                    lsb = Convert.ToUInt32(majorObject);
                                                },
                                                out bacoidClassId, out instanceNumber, out classId, out status, out attribute);
        }

        /// <summary>
        /// Looks at the log for an error indicating the instance creation of a bacoid instance failed.  Digs out the appropiate information.
        /// </summary>
        private static bool DetermineDownloadErrorHelper(GarvevexList logEntries, int errorIndex, GetErrorCodeFromObject errorCodeDelegate, 
                                                         int majorIndex, int minorIndex, GetLSBAndMSB oidDelegate,
                                                         out uint bacoidClassId, out uint instanceNumber, out uint classId, out uint status, out uint attribute)
        {
            // Just init the values.
            bacoidClassId = 0;
            instanceNumber = 0;
            classId = 0;
            status = 0;
            attribute = 0;

            // Start at the bottom of the list of log entries and work our way up.  
            // There may be multiple errors in the list.  The last one should be the one we are interested in.
            for (int index = logEntries.Count - 1; index >= 2; index--)  // no need to look at 0 and 1.  That'll never have the error.
            {
                // Get the list for each index.
                GarvevexList entry = (GarvevexList)logEntries[index];

                // Some log points won't have the right number of values.  Some will have enums and some will have uint32s.  Use the delegate.
                uint? errorCode = errorCodeDelegate(entry[errorIndex]);

                // Only entries at position 2 or above are checked, because the class, status and
                // attribute come from the two entries before the match. Since the loop runs
                // downward, the highest matching position wins.
                if (errorCode != null && errorCode == ErrorLog_CreateMessageFailed)
                {
                    // Get the OID stuff out of the list.  Check out the where the delegate is 
                    // used if you are curious as to why the LSB and MSB might be switched.
                    uint msb;
                    uint lsb;
                    oidDelegate(entry[majorIndex], entry[minorIndex], out msb, out lsb);

                    // first 26 bits is the class id. Second 22 bits is the instance number.
                    bacoidClassId = msb >> 6;
                    // Example: msb = 321 (0x141) and lsb = 2 give class 321 >> 6 = 5 and instance
                    // (1 << 16) | 2 = 65538. lsb is ORed in unmasked, so it must fit in 16 bits.
                    instanceNumber = ((msb & 0x0000003F) << 16) | lsb;

                    // The class being created (first TSM).. this is the second to the last.
                    classId = Convert.ToUInt32(((GarvevexList)logEntries[index - 2])[majorIndex]);

                    // The attribute being xfered when the error ocurred (second TSM).. this is the last list.
                    status = Convert.ToUInt32(((GarvevexList)logEntries[index - 2])[minorIndex]);
                    // The two preceding entries are read at the same positions as the OID for the
                    // chosen layout. A non-list entry there throws InvalidCastException.
                    attribute = Convert.ToUInt32(((GarvevexList)logEntries[index - 1])[majorIndex]);
                    return true;
                }
            }

            // not found.
            return false;
        }
    }
}
