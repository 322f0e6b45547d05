/*
 * Declares the utility's shared vocabulary: datalink statistic records and enumerations for baud
 * rates, port and Bluetooth link states, error and return codes and message kinds.
 * MSTP_INFO_Structure nests a base record of traffic counts with a record of MSTP frame counters.
 * Enum values after the first are implicit and positional, so inserting a member mid-list
 * renumbers every later one. Most enums end with a count member.
 */
namespace SolreTra.BTCVT.WirelessUtility
{
    public struct MSTP_INFO_Structure
   {
        public BASE_DATALINK_STATISTICS baseStats;   // holds the MSTP and LMX-IP datalink statistics
        public MSTPDL_DATALINK_STATISTICS mstpStats; // holds the MSTP datalink statistics
   }

    /// <summary>
    /// Traffic totals common to a datalink, with a reset time and date stored alongside them.
    /// </summary>
    public struct BASE_DATALINK_STATISTICS
    {
        public TIME_PARM_Structure ResetTime;
        public DATE_PARM_Structure ResetDate;
        public int MsgTxs;
        public int MsgRcvs;
        public int BCastMsgTxs;
        public int BCastMsgRcvs;
        public int Retries;
        public int TxFails;
    }

    /// <summary>
    /// One int counter per MSTP frame type in each direction, then byte totals, error counts and
    /// token-loop figures.
    /// </summary>
    public struct MSTPDL_DATALINK_STATISTICS
    {
        public int Token_Frames_Txed;
        public int Token_Frames_Rxed;
        public int PFM_Frames_Txed;
        public int PFM_Frames_Rxed;
        public int ReplyToPFM_Frames_Txed;
        public int ReplyToPFM_Frames_Rxed;
        public int TestRequest_Frames_Txed;
        public int TestRequest_Frames_Rxed;
        public int TestResponse_Frames_Txed;
        public int TestResponse_Frames_Rxed;
        public int DataExpectingReply_Frames_Txed;
        public int DataExpectingReply_Frames_Rxed;
        public int DataNotExpectingReply_Frames_Txed;
        public int DataNotExpectingReply_Frames_Rxed;
        public int ReplyPostponed_Frames_Txed;
        public int ReplyPostponed_Frames_Rxed;
        public int Unexpected_Frames_Rxed;
        public int Packets_Timed_Out;
        public int Packets_Too_Long;
        public int Bytes_Txed;
        public int Bytes_Rxed;
        public int Framing_Errors;
        public int Overrun_Errors;
        public int Header_CRC_Errors;
        public int Data_CRC_Errors;
        public int Reply_Too_Slow_Datalink_Errors;
        public int Reply_Too_Slow_Application_Errors;
        public int Internal_Errors;
        public int Buffer_Overflows;
        public int Lost_Token;
        public int Token_Loop_Time;
        public int Max_Token_Loop_Time;
        public int Max_Output_Queue_Used;
    }

    public enum MSTPBaudRates : byte
    {
       MSTPDL_BAUD_AUTO,
       MSTPDL_BAUD_1200,
       MSTPDL_BAUD_9600,
       MSTPDL_BAUD_19200,
       MSTPDL_BAUD_38400,
       MSTPDL_BAUD_76800,

       /// <summary>
       /// Equals 6, since AUTO is 0 and 76800 is 5; new rates belong above it to keep it a count.
       /// </summary>
       NO_OF_MSTPDL_BAUD_RATE_ENUMS
    }

    public enum MSTPLinkStatus : byte
    {
       /// <summary>
       /// Zero, so a default MSTPLinkStatus reads as not configured.
       /// </summary>
       MSTPDL_PORT_STATUS_NOT_CONFIGURED,
       MSTPDL_PORT_STATUS_ACTIVE,
       MSTPDL_PORT_STATUS_WAITING_FOR_PFM,
       MSTPDL_PORT_STATUS_NOT_RECD_TOKEN_FOR_LONG,
       MSTPDL_PORT_STATUS_DUPLICATE_MAC_ADDRESS,
       MSTPDL_PORT_STATUS_FORCING_BAUD,

       /// <summary>
       /// Equals 6, the number of statuses above it.
       /// </summary>
       NO_OF_MSTPDL_PORT_STATUS_ENUMS
    }

    public enum BTCVT_UTIL_ERRORCODE : int
    {
       /// <summary>
       /// Only this value is fixed; the following codes take 1 to 4 in order.
       /// </summary>
       ERROR_NOERROR = 0,
       FLOW_CONTROL_ON,
       TEST_MSG_RESPONSE_TIMEOUT,
       BT_CONNECT_FAILED,
       BLUETOOTH_READ_WRITE_ERROR,
    }

    public enum ReturnCode : byte
    {
        /// <summary>
        /// Zero, so a default ReturnCode means no error.
        /// </summary>
        RETURNCODE_NOERROR,
   
        RETURNCODE_UNKNOWN,

        OSAPI_TASKREGISTER_SUCCESS,
        OSAPI_TASKREGISTER_FAIL,
        OSAPI_TASKREGISTER_WINDOWCREATIONFAILED,
        OSAPI_TASKREGISTER_UNKNOWN,

        OSAPI_SENDONEWAY_FAILED,
        OSAPI_CONNECTIONHANDLER_NOT_REGISTERED,
        OSAPI_MEMORY_ERROR,
        OSAPI_UNKNOWN_ERROR,

        OSAPI_TASKDEREGISTER_SUCCESS,
        OSAPI_TASKDEREGISTER_FAIL,
        OSAPI_CONNECTIONTASK_NOTSTARTED,

       UTILOSAPIDLL_NOT_CLOSED_PROPERLY,

        /// <summary>
        /// Equals 14, the number of codes above it; new codes go before it.
        /// </summary>
        TOTAL_RETURN_CODES,
    };

    public enum BluetoothLinkStatus : byte
    {
       /// <summary>
       /// Zero, so an unset BluetoothLinkStatus reads as disconnected.
       /// </summary>
       BT_LINK_DISCONNECTED,
       BT_LINK_SEEKING,
       BT_LINK_CONNECTED,
       BT_LINK_POWER_CYCLE
    }

    public enum UtilityMessageType : byte
    {
      /// <summary>
      /// Zero, so a default message type is unknown; requests and responses sit in adjacent pairs,
      /// such as MSTP_INFO_REQUEST at 8 and MSTP_INFO_RESPONSE at 9.
      /// </summary>
      UNKNOWN_MESSAGE,
      UTILITY_STARTED,
      UTILITY_STOPPED,

      BTCVT_CONNECT_REQUEST,
      BTCVT_DISCONNECT_REQUEST,
      INIT_DATA_REQUEST,
      INIT_DATA,
      BTCVT_CONNECTION_STATUS,
      BTCVT_MSTP_INFO_REQUEST,
      BTCVT_MSTP_INFO_RESPONSE,
      BTCVT_LMX_INFO_REQUEST,
      BTCVT_LMX_INFO_RESPONSE,
      BTCVT_MSTP_TEST_MSG_REQUEST,
      BTCVT_MSTP_TEST_MSG_RESPONSE,
      BTCVT_HEARTBEAT_REQUEST,
      BTCVT_HEARTBEAT_RESPONSE,
      BTCVT_MSTP_INFO_CLEAR,
      BTCVT_SET_BAUD_RATE,

      /// <summary>
      /// Equals 18, the number of message types above it.
      /// </summary>
      TotalNumberOfUtilMsgs
   };
}
