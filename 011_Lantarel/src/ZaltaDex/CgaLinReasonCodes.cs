/*
 * Holds string constants for linearity reason codes in two sets, canonical full-word codes and
 * deprecated short codes, with no mapping between them. Callers compare or store these values by
 * name instead of repeating the literals.
 */
namespace ZaltaDex
{
	static class CgaLinReasonCodes
	{
		public const string cstrLinearityCanonicalReasonCode_QA = "QA";
		public const string cstrLinearityCanonicalReasonCode_DIAG = "DIAG";
		public const string cstrLinearityCanonicalReasonCode_INITIAL = "INITIAL";
		public const string cstrLinearityCanonicalReasonCode_RECERT = "RECERT";
		public const string cstrLinearityCanonicalReasonCode_ABBR = "ABBR";
		public const string cstrLinearityCanonicalReasonCode_OFFLINE = "OFFLINE";
		public const string cstrLinearityCanonicalReasonCode_INVALID = "INVALID";
		/// <summary>
		/// Deprecated codes are one or two letters. The deprecated QA constant has the same text as
		/// the canonical QA above, so a stored value of "QA" matches both sets and cannot show by
		/// itself which set it came from.
		/// </summary>
		public const string cstrLinearityDeprecatedReasonCode_Cert = "C";
		public const string cstrLinearityDeprecatedReasonCode_Diag = "D";
		public const string cstrLinearityDeprecatedReasonCode_Recert = "R";
		public const string cstrLinearityDeprecatedReasonCode_Q = "Q";
		public const string cstrLinearityDeprecatedReasonCode_QA = "QA";
		public const string cstrLinearityDeprecatedReasonCode_Grace = "G";
		public const string cstrLinearityDeprecatedReasonCode_RecertQA = "RQ";
		public const string cstrLinearityDeprecatedReasonCode_RecertGrace = "RG";
		public const string cstrLinearityDeprecatedReasonCode_Offline = "OL";
		public const string cstrLinearityDeprecatedReasonCode_Abbr = "AL";
	}
}
