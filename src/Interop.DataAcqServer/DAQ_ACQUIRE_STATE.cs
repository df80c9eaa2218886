/*
 * Lists the two acquisition states, not acquiring (0) and acquiring (1), followed by a count value
 * of 2.
 */
namespace Interop.DataAcqServer
{
	using System;
	using System.Runtime.InteropServices;
	using System.Runtime.Versioning;
	
 	[Guid("86BAD4B0-B3A6-11D6-8AE7-0050DA2EBF46")]
	public enum DAQ_ACQUIRE_STATE
	{
		DAQ_DATA_NOT_ACQUIRING		= 0x00000000,
		DAQ_DATA_ACQUIRING		    = 0x00000001,
		DAQ_ACQUIRE_STATE_MAX       = 0x00000002,
	}
}
