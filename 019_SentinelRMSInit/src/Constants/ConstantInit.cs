using System;
using System.Linq;

namespace SentinelRMSInit.Constants
{
    public class ConstantInit
    {
        /* Error Codes */
        public const uint ERR_KEY_INFO_SUCCESS = 0x00000000;		/* Success */
        /// <summary>
        /// Most codes are single bits, but a failing call is reported as one whole value, so
        /// compare with equality, not masks.
        /// </summary>
        public const uint ERR_INVALID_INPUT = 0x00000001;			/* Invalid input to the function. */
        public const uint ERR_INIT_LIB_FAIL = 0x00000002;			/* Library initialization failed. */
        public const uint ERR_INIT_INFO_EXISTS = 0x00000008;		/* Key exists in Registry. */
        public const uint ERR_INIT_SEC_FAIL = 0x00000010;			/* Security break due to changed permissions for registry. */
        public const uint ERR_INIT_KEY_FAIL = 0x00000020;			/* Creating registry key failed. */
        public const uint ERR_INIT_KEY_SEC_FAIL = 0x00000040;		/* security break due to changed permissions for file. */
        public const uint ERR_INIT_OPEN_KEY_FAIL = 0x00000080;		/* Opening registry key failed */
        public const uint ERR_INIT_SET_VALUE_FAIL = 0x00000100;	    /* Setting registry value failed */
        public const uint ERR_INIT_QUERY_FAIL = 0x00000200;		    /* Getting registry value failed. */
        public const uint ERR_INIT_FILE_FAIL = 0x00000400;			/* Open file failed. */
        public const uint ERR_INIT_FILE_OPEN_FAIL = 0x00000800;	    /* Open File Failed. */
        public const uint ERR_INIT_FILE_WRITE_FAIL = 0x00001000;	/* Writing File Failed. */
        public const uint ERR_INIT_FILE_SEC_FAIL = 0x00002000;		/* Security Break since file permissions are changed */
        public const uint ERR_EXCEPTION_OCCURED = 0x00004000;		/* Exception is raised */
        public const uint ERR_INIT_FILE_INFO_EXISTS = 0x00008000;	/* File already exists. */
        public const uint ERR_INTERNAL_FAIL = 0x00010000;			/* internal failure. */
        public const uint ERR_INSUFFICIENT_PERMISIONS = 0x00020000;/* Insufficient permissions */
        public const uint ERR_TAMPER_DETECTED = 0x00040000;		/* Tampering detected */
        public const uint ERR_INIT_PATH_FAILED = 0x00080000;		/* Creating Identifier file at the given path failed */
        public const uint ERR_INIT_FILE_READ_FAIL = 0x00100000;	/* Reading from file failed */
        public const uint ERR_NORESOURCES = 0x00200000;			/* inability to allocate resources */
        public const uint ERR_LOCK_ERROR = 0x00400000;				/* Error acquiring or releasing lock */
        public const uint ERR_INIT_CONFIG_FAIL = 0x00800000;		/* Configuration file error */
        /// <summary>
        /// Bits 0x01000000 through 0x08000000 are skipped here except for ERR_CONSUME_INIT_FAIL
        /// below.
        /// </summary>
        public const uint ERR_TIME_TAMPER_INIT_FAIL = 0x10000000;	/* Error in timetamper information  */
        public const uint ERR_COMMUTER_PRS_INIT_FAIL = 0x20000000; /* Commuter license PRS initialization failed */
        public const uint ERR_GRACE_PRS_INIT_FAIL = 0x40000000;	/* When Grace PRS initialization failed. */
        public const uint ERR_TRIAL_INIT_FAIL = 0x80000000;		/* When Trial PRS initialization failed. */
        /// <summary>
        /// This value covers the same bits as the four codes above combined (0x10000000 |
        /// 0x20000000 | 0x40000000 | 0x80000000 = 0xF0000000), so a bit test against it also
        /// matches those codes.
        /// </summary>
        public const uint ERR_STDRVK_INIT_FAIL = 0xF0000000;		/* error code for check standard rvk */
        public const uint ERR_CONSUME_INIT_FAIL = 0x01000000;		/* When Consume PRS Initialization failed. */

        /* VLS function defined error code*/
        public const uint VLS_SYSTEM_EXCEPTION = 501;			/* System exception during initialization */

    }
}
