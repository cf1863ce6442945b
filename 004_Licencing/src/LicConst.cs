/*
 * Holds the integer and string constants that the licensing wrapper passes to, or compares with,
 * the native licensing library: lock-criteria bit masks, trace and switch values, licence modes,
 * store indexes, buffer sizes, discovery flags and the numeric status codes the library returns.
 * Every member is a compile-time const, so other assemblies inline its value, and changing a value
 * needs a rebuild of each assembly that uses it. SentinelLicence reads VLS_STANDALONE as the
 * standalone server name and VLS_OFF for its switch calls. It also uses VLS_NO_SUCH_FEATURE,
 * VLS_TRIAL_LIC_EXHAUSTED and LS_LICENSE_EXPIRED to classify request results.
 */
using System;

/*
 * Type - library internal definitions for Sentinel
 */

/* VLS lock criteria bits */
public class LicConst
{
	/// <summary>
	/// 0x3FF sets the ten lowest bits, 0x001 through 0x200, so it leaves out 0x400, which
	/// VLS_LOCK_ALL (0x7FF) includes; the bit values listed here match the VLS_LOCK_* constants
	/// further down.
	/// </summary>
	public const int LOCK_CRITERIA = 0x3FF; /* bit mask of lock bits to be used
											when DISK_ID is NOT specified
											PROCESSOR_ID 0x0001,
											IP_ADDRESS 0x0002,
											DISK_ID 0x0004,
											HOSTNAME 0x0008,
											ETHERNET 0x0010,
											NW_IPX 0x0020,
											NW_SERIAL 0x0040
											PORTABLE_SERV 0x0080
											CUSTOM 0x0100 */

	public const string VLS_STANDALONE = "no-net";

#region DIAGNOSTICS
	/// <summary>
	/// Trace levels are single bits, 1, 2 and 4, so they combine with bitwise OR.
	/// </summary>
	public const int VLS_NO_TRACE = 0;		/* turn off tracing */
	public const int VLS_TRACE_KEYS = 1;	/* turn on the key tracing operation */
	public const int VLS_TRACE_FUNCTIONS = 2; /* turn on the function tracing operations */
	public const int VLS_TRACE_ERRORS = 4;		/* turn on the error tracing operations */
	/// <summary>
	/// 1 | 2 | 4 gives 7, with every trace bit set.
	/// </summary>
	public const int VLS_TRACE_ALL = (VLS_TRACE_KEYS | VLS_TRACE_FUNCTIONS | VLS_TRACE_ERRORS);
	/* turn all tracing on */
	public const int VLS_TRACE_DEFAULT = VLS_NO_TRACE;	/*  tracing is off */

	/// <summary>
	/// SentinelLicence passes VLS_OFF to both its error-handler call and its remote-session call
	/// during initialisation.
	/// </summary>
	public const int VLS_ON = 1;		/* tag values for error handle */
	public const int VLS_OFF = 0;
	public const int VLS_EH_SET_ALL = 0;
 
    /// <summary>
    /// VLS_TRUE is 0 and VLS_FALSE is 1, the reverse of the usual 1-for-true convention, so compare
    /// against these names rather than against literal 0 or 1.
    /// </summary>
    public const int VLS_TRUE = 0;
    public const int VLS_FALSE = 1;
#endregion

#region VLS CUSTOM TYPES AND CONSTANTS
	public const int VLS_NULL = 0;

	public const int VLS_ISSUE_COMMUTER_CODES =		1;
	public const int VLS_NOT_ISSUE_COMMUTER_CODES =	0;

	public const int VLS_REDUNDANT_CODE =		1;
	public const int VLS_NON_REDUNDANT_CODE =	0;

	public const int VLS_MAJORITY_RULE_FOLLOWS =		1;
	public const int VLS_MAJORITY_RULE_NOT_FOLLOWS =	0;

	/// <summary>
	/// Sharing-criterion IDs run 0 to 4, and each has a string twin below holding its decimal text;
	/// if either side of a pair changes, the other must change with it.
	/// </summary>
	public const int VLS_NO_SHARING =				0;
	public const int VLS_USER_NAME_ID =				1;
	public const int VLS_CLIENT_HOST_NAME_ID =		2;
	public const int VLS_X_DISPLAY_NAME_ID =		3;
	public const int VLS_VENDOR_SHARED_ID	=		4;

	public const string VLS_NO_SHARING_STRING =				"0";
	public const string VLS_USER_NAME_ID_STRING =			"1";
	public const string VLS_CLIENT_HOST_NAME_ID_STRING =	"2";
	public const string VLS_X_DISPLAY_NAME_ID_STRING =		"3";
	public const string VLS_VENDOR_SHARED_ID_STRING =		"4";

	/// <summary>
	/// Hold types 0 to 2 pair with decimal-text strings below in the same way as the sharing IDs.
	/// </summary>
	public const int VLS_HOLD_NONE = 0;
	public const int VLS_HOLD_VENDOR = 1;
	public const int VLS_HOLD_CODE = 2;

	public const string VLS_HOLD_NONE_STRING = "0";
	public const string VLS_HOLD_VENDOR_STRING = "1";
	public const string VLS_HOLD_CODE_STRING = "2";

	/// <summary>
	/// Licence modes 0 to 3 are plain values, not bits, so they are compared for equality rather
	/// than masked.
	/// </summary>
	public const int VLS_NODE_LOCKED = 0;
	public const int VLS_FLOATING = 1;
	public const int VLS_DEMO_MODE = 2;
	public const int VLS_CLIENT_NODE_LOCKED = 3;

	/// <summary>
	/// Lock selectors up to 0x100 are single powers of two and combine with bitwise OR.
	/// </summary>
	public const int VLS_LOCK_ID_PROM = 1;
	public const int VLS_LOCK_IP_ADDR = 2;	
	public const int VLS_LOCK_DISK_ID = 4;	
	public const int VLS_LOCK_HOSTNAME = 8;	
	public const int VLS_LOCK_ETHERNET = 0x10	;
	public const int VLS_LOCK_NW_IPX = 0x20;
	public const int VLS_LOCK_NW_SERIAL = 0x40;
	public const int VLS_LOCK_PORTABLE_SERV = 0x80;
	public const int VLS_LOCK_CUSTOM = 0x100;
	/// <summary>
	/// 0x190 is not one bit: it equals 0x100 | 0x80 | 0x10, so a mask test with it also matches the
	/// CUSTOM, PORTABLE_SERV and ETHERNET bits.
	/// </summary>
	public const int VLS_LOCK_CUSTOMEX = 0x190;
	public const int VLS_LOCK_HIGHEST_BIT = 11;
	/// <summary>
	/// Eleven lock bits give 2^11 - 1 = 0x7FF, covering bits 0x001 through 0x400.
	/// </summary>
	public const int VLS_LOCK_ALL = 0x7ff; /* all lock criteria combined together */

	public const int VLS_NO_EXPIRATION = (-1);  /* no system/license expiration */
	public const int VLS_INFINITE_KEYS = 65535;	/* no limit on the number of keys */
	public const string VLS_INFINITE_KEYS_STRING = "";

	/// <summary>
	/// Request flags 1, 2, 4 and 16 are distinct bits; VLS_MAX_CUSTOMEX_COUNT and
	/// VLS_LOCK_CODE_SIZE, declared among them, are sizes, not flags.
	/// </summary>
	public const int VLS_REQ_GET = 1;
	public const int VLS_REQ_QUEUE = 2;
    public const int VLS_MAX_CUSTOMEX_COUNT = 8;
    public const int VLS_LOCK_CODE_SIZE = 17;
	public const int VLS_REQ_GET_SW = 16;
	public const int VLS_GET_CUSTOMEX = 4;

	public const int VLS_MAX_LICENSE_SIZE	= 1024;
	public const int VLS_MAX_CUSTOM_LICENSE_SIZE	= 2048;

	public const int VLS_TRIAL_DAYSCNT_DISABLED = 0;
	public const int VLS_TRIAL_ELAPSEDHOURS_DISABLED = 0;
	public const int VLS_TRIAL_EXECUTIONCNT_DISABLED = 0;

	/// <summary>
	/// Trial states run 0, 1, 2; the status code VLS_TRIAL_LIC_EXHAUSTED (37) belongs to a separate
	/// numbering.
	/// </summary>
	public const int VLS_TRIAL_UNUSED = 0;
	public const int VLS_TRIAL_ACTIVE = 1;
	public const int VLS_TRIAL_EXHAUSTED = 2;

	/// <summary>
	/// Precedence uses -1, 0 and 1, so a signed comparison, not a bit test, tells the values apart.
	/// </summary>
	public const int VLS_PRECEDENCE_TRIAL_OVERRIDE_NORMAL	=	(-1);
	public const int VLS_PRECEDENCE_DISABLE					=	0;
	public const int VLS_PRECEDENCE_DEFAULT					=	1;
	

	/// <summary>
	/// Same value, 17, as VLS_LOCK_CODE_SIZE, but the two are separate constants, so changing one
	/// leaves the other as it is.
	/// </summary>
	public const int VLS_MAX_LICENSE_HASH_LEN	=	17;
	/// <summary>
	/// Store selectors count up from 0 to 5 without gaps.
	/// </summary>
	public const int VLS_LICENSE_STORE			=	0;
	public const int VLS_TRIAL_STORE			=	1;
	public const int VLS_REVOCATION_STORE		=	2;
	public const int VLS_COMMUTER_CLIENT_STORE	=	3;
	public const int VLS_COMMUTER_SERVER_STORE	=	4;
	public const int VLS_GRACE_STORE			=	5;

	public const int VLS_LICENSE_STATE_INACTIVE	=	0;
	public const int VLS_LICENSE_STATE_ACTIVE	=	1;

	public const int VLS_MAXPATHLEN = 256;
	/// <summary>
	/// Defined from VLS_MAXPATHLEN, so both are 256 and change together.
	/// </summary>
	public const int VLS_LICENSE_STORAGE_MAXPATHLEN = VLS_MAXPATHLEN;
#endregion

#region LOCK CODE PARAMETERS
	/// <summary>
	/// MAX_BUF_LEN below is derived as 128 * 4 = 512, so it follows any change made here.
	/// </summary>
	public const int MAX_NAME_LEN = 128;	/* maximum size for exponent, modulus and */
	/* protected data */
	public const int MAX_BUF_LEN = (MAX_NAME_LEN * 4);	/* maximum size for returned buffer */
	/* from an encryption function */
	public const int MAX_ENCRYPTION_LEVEL = 4;
	public const int MAX_CPU_ID_LEN = 24;
#endregion

	/// <summary>
	/// Discovery options 1, 2 and 4 are bits combined with OR; the default equals 0 and sets none
	/// of them.
	/// </summary>
	public const int VLS_DISC_NO_OPTIONS		= 0;
	public const int VLS_DISC_RET_ON_FIRST		= 1; /* stop on first valid discovered license */
	public const int VLS_DISC_PRIORITIZED_LIST	= 2; /* order list of discovered servers based
						on time taken to discover and respond */
	public const int VLS_DISC_NO_USERLIST		= 4; /* do not use USER_LIST list fo res discovery */
	public const int VLS_DISC_DEFAULT_OPTIONS	= VLS_DISC_NO_OPTIONS;

	/* return on first valid license; since the getnlskeys and getnlskeys_w APIs 
	 * behave differently with respect to this option, it is better to use 
	 * getnlskeys_ex or getnlskeys_ex_w to specify this 
	 */
	public const int NO_RET_ON_FIRST	= 0;
	/// <summary>
	/// These two values, 0 and 1, equal VLS_DISC_NO_OPTIONS and VLS_DISC_RET_ON_FIRST numerically,
	/// but they are separate constants.
	/// </summary>
	public const int RET_ON_FIRST		= 1;

	public const int MAXFEALEN	= 64;
	public const int MAXLEN		= 64;
	public const int MAXVERLEN	= 12;
	
	public const int SITEINFOLEN = 150;
	public const int VENINFOLEN = 98;

	public const int MAXCLLOCKLEN	= 200;	  /* max size for buffers for lock functions */

	/* possible return codes from VLS */
	public const int VLS_NO_LICENSE_GIVEN			= 1;
	/// <summary>
	/// The status codes here count up by one from 1 to 91 with no gaps; SentinelLicence tests a
	/// request's status against 18, 37 and LS_LICENSE_EXPIRED and treats every other non-zero code
	/// as a generic failure.
	/// </summary>
	public const int VLS_APP_UNNAMED				= 2;
	public const int VLS_HOST_UNKNOWN				= 3;
	public const int VLS_NO_SERVER_FILE				= 4;
	public const int VLS_NO_SERVER_RUNNING			= 5;
	public const int VLS_APP_NODE_LOCKED			= 6;
	public const int VLS_NO_KEY_TO_RETURN			= 7;
	public const int VLS_RETURN_FAILED				= 8;
	public const int VLS_NO_MORE_CLIENTS			= 9;
	public const int VLS_NO_MORE_FEATURES			= 10;
	public const int VLS_CALLING_ERROR				= 11;
	public const int VLS_INTERNAL_ERROR				= 12;
	public const int VLS_SEVERE_INTERNAL_ERROR		= 13;
	public const int VLS_NO_SERVER_RESPONSE			= 14;
	public const int VLS_USER_EXCLUDED				= 15;
	public const int VLS_UNKNOWN_SHARED_ID			= 16;
	public const int VLS_NO_RESPONSE_TO_BROADCAST	= 17;
	public const int VLS_NO_SUCH_FEATURE			= 18;
	public const int VLS_ADD_LIC_FAILED				= 19;
	public const int VLS_DELETE_LIC_FAILED			= 20;
	public const int VLS_LOCAL_UPDATE				= 21;
	public const int VLS_REMOTE_UPDATE				= 22;
	public const int VLS_VENDORIDMISMATCH			= 23;
	public const int VLS_MULTIPLE_VENDORID_FOUND	= 24;
	public const int VLS_BAD_SERVER_MESSAGE			= 25;
	public const int VLS_CLK_TAMP_FOUND				= 26;
	public const int VLS_NOT_AUTHORIZED				= 27;
	public const int VLS_INVALID_DOMAIN				= 28;
	public const int VLS_UNKNOWN_TAG_TYPE			= 29;
	public const int VLS_INVALID_TAG_TYPE			= 30;
	public const int VLS_UNKNOWN_TAG				= 31;
	public const int VLS_UPDATE_TAGGED_KEY_ERROR	= 32;
	public const int VLS_TAGS_NOT_SUPPORTED			= 33;
	public const int VLS_LOG_FILE_NAME_NOT_FOUND	= 34;
	public const int VLS_LOG_FILE_NAME_NOT_CHANGED	= 35;
	public const int VLS_FINGERPRINT_MISMATCH		= 36;
	public const int VLS_TRIAL_LIC_EXHAUSTED		= 37;
	public const int VLS_NO_UPDATES_SO_FAR			= 38;
	public const int VLS_ALL_UNITS_RELEASED			= 39;
	public const int VLS_QUEUED_HANDLE				= 40;
	public const int VLS_ACTIVE_HANDLE				= 41;
	public const int VLS_AMBIGUOUS_HANDLE			= 42;
	public const int VLS_NOMORE_QUEUE_RESOURCES		= 43;
	public const int VLS_NO_SUCH_CLIENT				= 44;
	public const int VLS_CLIENT_NOT_AUTHORIZED		= 45;
	public const int VLS_BAD_DISTB_CRIT				= 46;
	public const int VLS_LEADER_NOT_PRESENT			= 47;
	public const int VLS_SERVER_ALREADY_PRESENT		= 48;
	public const int VLS_SERVER_NOT_PRESENT			= 49;
	public const int VLS_FILE_OPEN_ERROR			= 50;
	public const int VLS_BAD_HOSTNAME				= 51;
	public const int VLS_DIFF_LIB_VER				= 52;
	public const int VLS_NON_REDUNDANT_SRVR			= 53;
	public const int VLS_MSG_TO_LEADER				= 54;
	public const int VLS_CONTACT_FAILOVER_SERVER	= 55;
	public const int VLS_UNRESOLVED_IP_ADDRESS		= 56;
	public const int VLS_UNRESOLVED_HOSTNAME		= 57;
	public const int VLS_INVALID_IP_ADDRESS			= 58;
	public const int VLS_SERVER_FILE_SYNC			= 59;
	public const int VLS_POOL_FULL					= 60;
	public const int VLS_ONLY_SERVER				= 61;
	public const int VLS_FEATURE_INACTIVE			= 62;
	public const int VLS_MAJORITY_RULE_FAILURE		= 63;
	public const int VLS_CONF_FILE_ERROR			= 64;
	public const int VLS_NON_REDUNDANT_FEATURE		= 65;
	public const int VLS_NO_TRIAL_INFO				= 66;
	public const int VLS_TRIAL_INFO_FAILED			= 67;
	public const int VLS_ELM_LIC_NOT_ENABLE			= 68;
	public const int VLS_NOT_LINKED_TO_INTEGRATED_LIBRARY	=	69;
	public const int VLS_CLIENT_COMMUTER_CODE_DOES_NOT_EXIST =	70;
	/// <summary>
	/// This code (71) and VLS_CLIENT_ALREADY_EXIST (79) have nearly identical names but are
	/// distinct codes.
	/// </summary>
	public const int VLS_CLIENT_ALREADY_EXISTS				=	71;
	public const int VLS_NO_MORE_COMMUTER_CODE				=	72;
	public const int VLS_GET_COMMUTER_INFO_FAILED			=	73;
	public const int VLS_UNABLE_TO_UNINSTALL_CLIENT_COMMUTER_CODE =	74;
	public const int VLS_ISSUE_COMMUTER_CODE_FAILED			=	75;
	public const int VLS_UNABLE_TO_ISSUE_COMMUTER_CODE		=	76;
	public const int VLS_NOT_ENOUGH_COMMUTER_KEYS_AVAILABLE	=	77;
	public const int VLS_INVALID_INFO_FROM_CLIENT		=	78;
	public const int VLS_CLIENT_ALREADY_EXIST			=	79;
	public const int VLS_COMMUTER_CODE_DOES_NOT_EXIST	=	80;
	public const int VLS_COMMUTER_CODE_ALREADY_EXIST	=	81;
	public const int VLS_SERVER_SYNC_IN_PROGRESS		=	82;
	public const int VLS_REMOTE_CHECKOUT				=	83;
	public const int VLS_UNABLE_TO_INSTALL_COMMUTER_CODE =	84;
	public const int VLS_UNABLE_TO_GET_MACHINE_ID_STRING =	85;
	public const int VLS_INVALID_MACHINEID_STR	=	86;
	public const int VLS_EXCEEDS_LICENSE_LIFE	=	87;
	public const int VLS_TERMINAL_SERVER_FOUND	=	88;
	public const int VLS_NOT_APPROPRIATE_LIBRARY	=	89;
	public const int VLS_INVALID_FILETYPE		=	90;
	public const int VLS_NOT_SUPPORTED			=	91;

	/// <summary>
	/// The value is above int.MaxValue (0x7FFFFFFF), so it is declared uint, which matches the uint
	/// status that SentinelLicence compares it with.
	/// </summary>
	public const uint LS_LICENSE_EXPIRED		= 0xC800100D;
}
