namespace DraleLia
{
	/// <summary>
	/// Kinds of installation code: IC_00n is the n-th code of a request's InstCodes.
	/// </summary>
	public enum E_InstanceCode
	{
		IC_001_LOOP_BACK = 1,
		IC_002_MAC_ADDRESS = 2,
		IC_003_PRIMARY_HARRDISK_ID = 3,
		IC_004_WASCOMPUTER_NAME = 4,
		IC_005_WASDOMAIN_NAME = 5,
		IC_006_IP_ADDRESS = 6,
		IC_007_REMOTE_MAC_ADDRESS = 7,
		IC_008_EXTERN_IP_ADDRESS = 8,
		IC_009_NET_ID_STRING = 9
	}

	/// <summary>
	/// The command a try belongs to, in the numbers of the request types (DraleLiaConstants.REQ_*).
	/// </summary>
	public enum E_Commandtype
	{
		CT_RenewOrInfoLicence = DraleLiaConstants.REQ_CHECKKEY,
		CT_ActivateLicence = DraleLiaConstants.REQ_ACTIVATEMODULE,
		CT_CheckLicence = DraleLiaConstants.REQ_CHECKLICENCE,
		CT_DeactivateLicence = DraleLiaConstants.REQ_DEACTIVATELICENCE
	}

	/// <summary>
	/// What a rollback writes into tblHistory: Result and Active.
	/// </summary>
	public class Historyresult
	{
		public readonly int Value;
		public readonly int Active;

		private Historyresult(int value, int active)
		{
			Value = value;
			Active = active;
		}

		public static readonly Historyresult OKAY = new Historyresult(DraleLiaConstants.HIST_ACTIVATION_SUCC, DraleLiaConstants.HIST_ACTIVE_YES);
		public static readonly Historyresult ROLLED_BACK = new Historyresult(DraleLiaConstants.HIST_ACTIVATION_FAILED, DraleLiaConstants.HIST_ACTIVE_NO);
		public static readonly Historyresult RESERVATION_OVERWRITTEN = new Historyresult(DraleLiaConstants.HIST_ACTIVATION_FAILED, DraleLiaConstants.HIST_ACTIVE_NO);
		public static readonly Historyresult REGISTRATION_OVERWRITTEN = new Historyresult(DraleLiaConstants.HIST_ACTIVATION_FAILED, DraleLiaConstants.HIST_ACTIVE_NO);
		public static readonly Historyresult THINKLIC = new Historyresult(DraleLiaConstants.HIST_DEACTIVATELICENCE_FAILED, DraleLiaConstants.HIST_ACTIVE_YES);
		public static readonly Historyresult KEY_LOCKED = new Historyresult(DraleLiaConstants.HIST_CHECKLICENCE_FREEZE_FAILED, DraleLiaConstants.HIST_ACTIVE_NO);
	}

	/// <summary>
	/// The rollback each acknowledge type (tblToAcknowledge.AckType, DraleLiaConstants.ACK_*) asks for.
	/// </summary>
	public struct AckType
	{
		/// <summary>new key: the activation goes</summary>
		public const int ACK_DELETION = DraleLiaConstants.ACK_STANDARD_NEW;
		/// <summary>used key: its try is given back</summary>
		public const int ACK_ROLLBACK = DraleLiaConstants.ACK_STANDARD;
		/// <summary>new licence entry: the reservation goes</summary>
		public const int ACK_RESERVATION = DraleLiaConstants.ACK_CHECKLIC_NEW;
		/// <summary>renewed licence: the history is rolled back</summary>
		public const int ACK_UNLOCKANDNOTRUN = DraleLiaConstants.ACK_CHECKLIC;
		/// <summary>deactivated licence: it stays licensed, the try is taken again</summary>
		public const int ACK_THINKLIC = DraleLiaConstants.ACK_DEACTIVATELIC;
		/// <summary>frozen licence: the history says locked</summary>
		public const int ACK_KEYLOCKEDTHINKUNLIC = DraleLiaConstants.ACK_CHECKLIC_FREEZE;
		/// <summary>reactivation without a try: only the history is rolled back</summary>
		public const int ACK_REGISTRATION_OVERWRITTEN = DraleLiaConstants.ACK_STANDARD_REACTIVATION;
	}
}
