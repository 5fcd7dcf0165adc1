/*
 * Reverses in the database what one acknowledgement record stands for, then deletes that record.
 * doRollback reads the AckType field and, case by case, updates the tblHistory row named by
 * idxHistory and updates or deletes the tblWASActivation row named by idxWASActivation. removeMe
 * deletes the tblToAcknowledge row and flags the object as deleted. Both methods log any exception
 * and return lpwDatabaseError, and return 0 otherwise.
 */
using System;
using System.Reflection;
using de.renvonex.common.swbase;
using log4net;


namespace DraleLia
{
	/// <summary>
	/// Summary description for ToAcknowledge.
	/// </summary>
	public class ToAcknowledge : SWBaseObject
	{
		private static ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		
		public ToAcknowledge()
		{
			InitBlock();
		}
		private void InitBlock()
		{
			
			
		}
    		
		/// <summary>
		/// Do rollback for myself
		/// </summary>
		public int doRollback(SJDBProperty dbp)
		{
			int iResult = 0;
			try
			{
				// An AckType value that matches no case runs no query, and the method returns 0.
				switch(getFieldByName("AckType").AsInteger)
				{
					case AckType.ACK_RESERVATION: // overwritten...
						// The history row is unlinked from the activation (idxWASActivation =
						// NULL) before that activation row is deleted, so this row does not keep
						// the id of a removed row.
						dbp.execQuery("update tblHistory set Active = " + Historyresult.RESERVATION_OVERWRITTEN.Active + 
							", idxWASActivation = NULL, result = " + 
							Historyresult.RESERVATION_OVERWRITTEN.Value +
							" where idHistory = " + getFieldByName("idxHistory").AsInteger);
						dbp.execQuery("delete from tblWASActivation where idWASActivation = " + 
							getFieldByName("idxWASActivation").AsInteger);
						break;
					case AckType.ACK_REGISTRATION_OVERWRITTEN: // overwritten...
						dbp.execQuery("update tblHistory set Active = " + Historyresult.REGISTRATION_OVERWRITTEN.Active + 
							", result = " + 
							Historyresult.REGISTRATION_OVERWRITTEN.Value +
							" where idHistory = " + getFieldByName("idxHistory").AsInteger);
						break;
					case AckType.ACK_THINKLIC:
						// Only Active is changed here and result stays as it was, while the
						// activation's try count goes up by one.
						dbp.execQuery("update tblHistory set Active = " + Historyresult.THINKLIC.Active + "  where idHistory = " + getFieldByName("idxHistory").AsInteger);
						dbp.execQuery("update tblWASActivation set Tries = (Tries +1) where idWASActivation = " + getFieldByName("idxWASActivation").AsInteger);
						break;
					case AckType.ACK_ROLLBACK: 
						dbp.execQuery("update tblHistory set Active = " + Historyresult.ROLLED_BACK.Active + 
							", result = " + 
							Historyresult.ROLLED_BACK.Value +
							" where idHistory = " + getFieldByName("idxHistory").AsInteger);
						// The Tries > 0 condition keeps the count from going negative: a row
						// already at 0 is left as it is.
						dbp.execQuery("update tblWASActivation set Tries = (Tries -1) where idWASActivation = " + getFieldByName("idxWASActivation").AsInteger + " and Tries > 0");
						break;
					case AckType.ACK_DELETION:
						// Sets the same history values as the rollback case, but the activation
						// row is unlinked and then deleted instead of having its count lowered.
						dbp.execQuery("update tblHistory set Active = " + Historyresult.ROLLED_BACK.Active + 
							", idxWASActivation = NULL, result = " + 
							Historyresult.ROLLED_BACK.Value +
							" where idHistory = " + getFieldByName("idxHistory").AsInteger);
						dbp.execQuery("delete from  tblWASActivation where idWASActivation = " + 
							getFieldByName("idxWASActivation").AsInteger);
						break;
					case AckType.ACK_KEYLOCKEDTHINKUNLIC:
						// Only result is set; Active is left untouched.
						dbp.execQuery("update tblHistory set result = " + Historyresult.KEY_LOCKED.Value + "  where idHistory = " + getFieldByName("idxHistory").AsInteger);
						break;
					case AckType.ACK_UNLOCKANDNOTRUN:
						dbp.execQuery("update tblHistory set Active = " + Historyresult.ROLLED_BACK.Active + 
							", result = " + 
							Historyresult.ROLLED_BACK.Value +
							" where idHistory = " + getFieldByName("idxHistory").AsInteger);
						break;
						
				}
			}
			catch (Exception e)
			{
				log.Error("doRollback failed",e);
				iResult = DraleLiaConstants.lpwDatabaseError;
			}
			return iResult;

		}
		/// <summary>
		/// Remove Me
		/// </summary>
		public int removeMe(SJDBProperty dbp)
		{
			int iResult = 0;
			try
			{
				dbp.execQuery("delete from tblToAcknowledge where idToAcknowledge = " + getFieldByName("idToAcknowledge").AsInteger);
				// The state is set only after the delete query returned without an exception; on
				// failure the object keeps its previous state.
				State = SWBaseConstants.OS_DELETE; 
			}
			catch (Exception e)
			{
				log.Error("doRollback failed",e);
				iResult = DraleLiaConstants.lpwDatabaseError;
			}
			return iResult;
		}

	}
}
