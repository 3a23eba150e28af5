/*
 * Binds the exported functions of the native GPIB driver library through platform invoke and
 * exposes each one as a public static method with the same arguments. Every public wrapper calls
 * its private extern twin inside a try block. A DllNotFoundException becomes the exception built
 * by LangIntExceptionBuilder.GpibNotFound, and an EntryPointNotFoundException becomes the one
 * built by GpibOperationNotFound. Otherwise the driver's own return value is passed back
 * unchecked. The board-level routines whose exports return void instead report the value read from
 * ThreadIbsta right after the call. Four public static fields are filled through
 * RegisterToGetGlobals and read back by the getters at the end.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using NationalInstruments.BRAROLIN;
using NationalInstruments.BRAROLIN.Internal;

namespace NationalInstruments.BRAROLIN.Internal
{
	/// <summary>
	/// Tells the .NET Framework to skip its code-access-security stack walk on each transition into
	/// unmanaged code from this class. No permission demand is made on callers when they reach the
	/// driver functions below.
	/// </summary>
	[System.Security.SuppressUnmanagedCodeSecurityAttribute] 
	internal sealed class Gpib32Dll 
	{
		/// <summary>
		/// Every DllImport below names this one library. The runtime resolves it on the first call
		/// to an extern, not at startup. A missing file therefore shows up as a
		/// DllNotFoundException inside whichever wrapper runs first, and changing this value
		/// retargets every binding at once.
		/// </summary>
		private const string GpibDriverFileName = "Gpib-32.Dll";
		/// <summary>
		/// Receives the fourth out argument of RegisterToGetGlobals and is what GetGlobalCount
		/// returns. These four fields are public and static, so a single copy is shared by every
		/// thread and every caller in the process. Until something writes to them they hold the
		/// default zero.
		/// </summary>
		public static int _globalLongCount;
		/// <summary>
		/// Receives the first out argument of the registration call; GetGlobalStatus returns it.
		/// </summary>
		public static int _globalStatus;
		/// <summary>
		/// Receives the third out argument of the registration call.
		/// </summary>
		public static int _globalCount;
		/// <summary>
		/// Receives the second out argument of the registration call; GetGlobalError returns it.
		/// </summary>
		public static int _globalError;
		
		// Exported Functions
		[DllImport(GpibDriverFileName, EntryPoint="ibfind")]
		extern private static int 		_ibfind(string udname);
		/// <summary>
		/// The out int is passed by reference, so the driver writes the queried value directly into
		/// the caller's variable.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="ibask")]
		extern private static int 		_ibask(int ud, int option, out int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibcac")]
		extern private static int 		_ibcac(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibclr")]
		extern private static int 		_ibclr(int ud);
		/// <summary>
		/// This overload and the next both bind the ibcmd export. The string form is marshalled as
		/// a null-terminated ANSI string under the default character set, while the byte[] form
		/// passes raw bytes that may include zeros. Count is forwarded as given in both cases.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="ibcmd")]
		extern private static int 		_ibcmd(int ud, string buffer, int count);
		[DllImport(GpibDriverFileName, EntryPoint="ibcmd")]
		extern private static int 		_ibcmd(int ud, byte[] buffer, int count);
		/// <summary>
		/// The IntPtr is passed as a bare address. Nothing here allocates, pins or frees the memory
		/// behind it, so the caller owns that memory and its lifetime.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="ibcmda")]
		extern private static int 		_ibcmda(int ud, IntPtr buffer, int count);
		[DllImport(GpibDriverFileName, EntryPoint="ibconfig")]
		extern private static int 		_ibconfig(int ud, int option, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibdev")]
		extern private static int 		_ibdev(int boardID, int pad, int sad, int tmo, int eot, int eos);
		/// <summary>
		/// An LPStr StringBuilder acts as an ANSI output buffer whose native size comes from the
		/// builder's Capacity. The caller must reserve at least as much capacity as the count it
		/// passes, or the driver may write past the buffer.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="ibdiag")]
		extern private static int 		_ibdiag(int ud, [MarshalAs(UnmanagedType.LPStr)]StringBuilder buffer, int count);
		[DllImport(GpibDriverFileName, EntryPoint="ibdma")]
		extern private static int 		_ibdma(int ud, int v);
		/// <summary>
		/// Input goes in as an ANSI string, and Output comes back through a StringBuilder buffer
		/// sized from its Capacity.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="ibexpert")]
		extern private static int 		_ibexpert(int ud, int option, string Input, [MarshalAs(UnmanagedType.LPStr)]StringBuilder Output);
		[DllImport(GpibDriverFileName, EntryPoint="ibeos")]
		extern private static int 		_ibeos(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibeot")]
		extern private static int 		_ibeot(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibgts")]
		extern private static int 		_ibgts(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibist")]
		extern private static int 		_ibist(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="iblck")]
		extern private static int 		_iblck(int ud, int v, int LockWaitTime, int Reserved);
		[DllImport(GpibDriverFileName, EntryPoint="iblockx")]
		extern private static int 		_iblockx(int ud, int LockWaitTime, int LockShareName);
		[DllImport(GpibDriverFileName, EntryPoint="ibunlockx")]
		extern private static int 		_ibunlockx(int ud);
		/// <summary>
		/// The 16-bit result is written by reference into the caller's short; the int return is the
		/// driver's own status value.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="iblines")]
		extern private static int 		_iblines(int ud, out short result);
		[DllImport(GpibDriverFileName, EntryPoint="ibln")]
		extern private static int 		_ibln(int ud, int pad, int sad, out short listen);
		[DllImport(GpibDriverFileName, EntryPoint="ibloc")]
		extern private static int 		_ibloc(int ud);
		/// <summary>
		/// The delegate is marshalled to a native function pointer. The marshaller does not keep
		/// the delegate alive for later calls from native code, so the caller must hold a managed
		/// reference to it for as long as the driver may invoke it.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="ibnotify")]
		extern private static int 		_ibnotify(int ud, int mask, InternalNotifyCallbackFunction callback, object refdata );
		[DllImport(GpibDriverFileName, EntryPoint="ibonl")]
		extern private static int 		_ibonl(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibpad")]
		extern private static int 		_ibpad(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibpct")]
		extern private static int 		_ibpct(int ud);
		[DllImport(GpibDriverFileName, EntryPoint="ibpoke")]
		extern private static int 		_ibpoke(int ud, int option, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibppc")]
		extern private static int 		_ibppc(int ud, int v);
		/// <summary>
		/// This overload takes a byte array as the receive buffer; the next binds the same ibrd
		/// export with a StringBuilder for text. In both, count tells the driver how much it may
		/// write, so it must not exceed the buffer's length or Capacity.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="ibrd")]
		extern private static int 		_ibrd(int ud, byte[] buffer, int count);
		[DllImport(GpibDriverFileName, EntryPoint="ibrd")]
		extern private static int 		_ibrd(int ud, [MarshalAs(UnmanagedType.LPStr)]StringBuilder buffer, int count);
		[DllImport(GpibDriverFileName, EntryPoint="ibrda")]
		extern private static int 		_ibrda(int ud, IntPtr buffer, int count);
		[DllImport(GpibDriverFileName, EntryPoint="ibrdf")]
		extern private static int 		_ibrdf(int ud, string filename);
		/// <summary>
		/// A single byte result is returned by reference through ppr.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="ibrpp")]
		extern private static int 		_ibrpp(int ud, out byte ppr);
		[DllImport(GpibDriverFileName, EntryPoint="ibrsc")]
		extern private static int 		_ibrsc(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibrsp")]
		extern private static int 		_ibrsp(int ud, out byte spr);
		[DllImport(GpibDriverFileName, EntryPoint="ibrsv")]
		extern private static int 		_ibrsv(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibsad")]
		extern private static int 		_ibsad(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibsic")]
		extern private static int 		_ibsic(int ud);
		[DllImport(GpibDriverFileName, EntryPoint="ibsre")]
		extern private static int 		_ibsre(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibstop")]
		extern private static int 		_ibstop(int ud);
		[DllImport(GpibDriverFileName, EntryPoint="ibtmo")]
		extern private static int 		_ibtmo(int ud, int v);
		[DllImport(GpibDriverFileName, EntryPoint="ibtrg")]
		extern private static int 		_ibtrg(int ud);
		[DllImport(GpibDriverFileName, EntryPoint="ibwait")]
		extern private static int 		_ibwait(int ud, int mask);
		[DllImport(GpibDriverFileName, EntryPoint="ibwrt")]
		extern private static int 		_ibwrt(int ud, byte[] buffer, int count);
		[DllImport(GpibDriverFileName, EntryPoint="ibwrt")]
		extern private static int 		_ibwrt(int ud, string buffer, int count);
		[DllImport(GpibDriverFileName, EntryPoint="ibwrta")]
		extern private static int 		_ibwrta(int ud, IntPtr buffer, int count);
		[DllImport(GpibDriverFileName, EntryPoint="ibwrtf")]
		extern private static int 		_ibwrtf(int ud, string filename);
		[DllImport(GpibDriverFileName, EntryPoint="iblock")]
		extern private static int 		_iblock(int ud);
		[DllImport(GpibDriverFileName, EntryPoint="ibunlock")]
		extern private static int 		_ibunlock(int ud);
		/// <summary>
		/// These four parameterless exports return int values read after other calls. ThreadIbsta
		/// supplies the return value of every wrapper built on a void export below.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="ThreadIbsta")]
		extern private static int 		_ThreadIbsta();
		[DllImport(GpibDriverFileName, EntryPoint="ThreadIberr")]
		extern private static int 		_ThreadIberr();
		[DllImport(GpibDriverFileName, EntryPoint="ThreadIbcnt")]
		extern private static int 		_ThreadIbcnt();
		[DllImport(GpibDriverFileName, EntryPoint="ThreadIbcntl")]
		extern private static int 		_ThreadIbcntl();
		/// <summary>
		/// From this export down to WaitSRQ the functions return void. Their public wrappers obtain
		/// a status by calling ThreadIbsta afterwards instead.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="AllSpoll")]
		extern private static void 		_AllSpoll(int boardID, short[] addrlist, short[] results);
		[DllImport(GpibDriverFileName, EntryPoint="DevClear")]
		extern private static void 		_DevClear(int boardID, short address);
		[DllImport(GpibDriverFileName, EntryPoint="DevClearList")]
		extern private static void 		_DevClearList(int boardID, short[] addrlist);
		[DllImport(GpibDriverFileName, EntryPoint="EnableLocal")]
		extern private static void 		_EnableLocal(int boardID, short[] addrlist);
		[DllImport(GpibDriverFileName, EntryPoint="EnableRemote")]
		extern private static void 		_EnableRemote(int boardID, short[] addrlist);
		[DllImport(GpibDriverFileName, EntryPoint="FindLstn")]
		extern private static void 		_FindLstn(int boardID, short[] addrlist, short[] results, int limit);
		[DllImport(GpibDriverFileName, EntryPoint="FindRQS")]
		extern private static void 		_FindRQS(int boardID, short[] addrlist, out short dev_stat);
		[DllImport(GpibDriverFileName, EntryPoint="PPoll")]
		extern private static void 		_PPoll(int boardID, out short result);
		[DllImport(GpibDriverFileName, EntryPoint="PPollConfig")]
		extern private static void 		_PPollConfig(int boardID, short address, int dataLine, int lineSense);
		[DllImport(GpibDriverFileName, EntryPoint="PPollUnconfig")]
		extern private static void 		_PPollUnConfig(int boardID, short[] addrlist);
		[DllImport(GpibDriverFileName, EntryPoint="PassControl")]
		extern private static void 		_PassControl(int boardID, short address);
		/// <summary>
		/// The byte[] and StringBuilder overloads bind the same RcvRespMsg export. Count and
		/// termination are forwarded unchanged.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="RcvRespMsg")]
		extern private static void 		_RcvRespMsg(int boardID, byte[] buffer, int count, int termination);
		[DllImport(GpibDriverFileName, EntryPoint="RcvRespMsg")]
		extern private static void 		_RcvRespMsg(int boardID, [MarshalAs(UnmanagedType.LPStr)]StringBuilder buffer, int count, int termination);
		[DllImport(GpibDriverFileName, EntryPoint="ReadStatusByte")]
		extern private static void 		_ReadStatusByte(int boardID, short address, out short result);
		[DllImport(GpibDriverFileName, EntryPoint="Receive")]
		extern private static void 		_Receive(int boardID, short address, byte[] buffer, int count, int termination);
		[DllImport(GpibDriverFileName, EntryPoint="Receive")]
		extern private static void 		_Receive(int boardID, short address, [MarshalAs(UnmanagedType.LPStr)]StringBuilder buffer, int count, int termination);
		[DllImport(GpibDriverFileName, EntryPoint="ReceiveSetup")]
		extern private static void 		_ReceiveSetup(int boardID, short address);
		[DllImport(GpibDriverFileName, EntryPoint="ResetSys")]
		extern private static void 		_ResetSys(int boardID, short[] addrlist);
		/// <summary>
		/// String and byte[] overloads share the Send export. The string is marshalled as ANSI
		/// text, so count must match the bytes the driver should read, not a character count in
		/// another encoding.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="Send")]
		extern private static void 		_Send(int boardID, short address, string buffer, int count, int eotMode);
		[DllImport(GpibDriverFileName, EntryPoint="Send")]
		extern private static void 		_Send(int boardID, short address, byte[] buffer, int count, int eotMode);
		[DllImport(GpibDriverFileName, EntryPoint="SendCmds")]
		extern private static void 		_SendCmds(int boardID, byte[] buffer, int count);
		[DllImport(GpibDriverFileName, EntryPoint="SendDataBytes")]
		extern private static void 		_SendDataBytes(int boardID, byte[] buffer, int count, int eotMode);
		[DllImport(GpibDriverFileName, EntryPoint="SendDataBytes")]
		extern private static void 		_SendDataBytes(int boardID, string buffer, int count, int eotMode);
		[DllImport(GpibDriverFileName, EntryPoint="SendIFC")]
		extern private static void 		_SendIFC(int boardID);
		[DllImport(GpibDriverFileName, EntryPoint="SendLLO")]
		extern private static void 		_SendLLO(int boardID);
		[DllImport(GpibDriverFileName, EntryPoint="SendList")]
		extern private static void 		_SendList(int boardID, short[] addrlist, byte[] buffer, int count, int eotMode);
		[DllImport(GpibDriverFileName, EntryPoint="SendList")]
		extern private static void 		_SendList(int boardID, short[] addrlist, string buffer, int count, int eotMode);
		[DllImport(GpibDriverFileName, EntryPoint="SendSetup")]
		extern private static void 		_SendSetup(int boardID, short[] addrlist);
		[DllImport(GpibDriverFileName, EntryPoint="SetRWLS")]
		extern private static void 		_SetRWLS(int boardID, short[] addrlist);
		[DllImport(GpibDriverFileName, EntryPoint="TestSRQ")]
		extern private static void 		_TestSRQ(int boardID, out short result);
		[DllImport(GpibDriverFileName, EntryPoint="TestSys")]
		extern private static void 		_TestSys(int boardID, short[] addrlist, short[] results);
		[DllImport(GpibDriverFileName, EntryPoint="Trigger")]
		extern private static void 		_Trigger(int boardID, short address);
		[DllImport(GpibDriverFileName, EntryPoint="TriggerList")]
		extern private static void 		_TriggerList(int boardID, short[] addrlist);
		[DllImport(GpibDriverFileName, EntryPoint="WaitSRQ")]
		extern private static void 		_WaitSRQ(int boardID, out short result);
		/// <summary>
		/// Takes four ints by reference; RegisterToGetGlobals passes the static fields above in the
		/// order status, error, count, long count.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="RegisterGpibGlobalsForThread")]
		extern private static int		_RegisterGpibGlobalsForThread(out int status, out int Error, out int count, out int countl);
		/// <summary>
		/// Takes no arguments and touches none of the static fields, which keep their last values
		/// after it runs.
		/// </summary>
		[DllImport(GpibDriverFileName, EntryPoint="UnregisterGpibGlobalsForThread")]
		extern private static int		_UnRegisterGpibGlobalsForThread();

		/// <summary>
		/// The private constructor blocks instantiation; every member is static and reached through
		/// the class name.
		/// </summary>
		private Gpib32Dll() {}		
		
		/// <summary>
		/// Forwards the name to the ibfind export and returns its int result unchanged. It is the
		/// template for every wrapper below: one extern call in a try, with two catches that swap
		/// loader exceptions for library-specific ones built by LangIntExceptionBuilder.
		/// </summary>
		public static int ibfind(string udname)
		{
			// Only the extern call sits inside the try. Exceptions of any other type raised while
			// calling or marshalling reach the caller unchanged.
			try
			{ 
				return _ibfind(udname);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				// The loader could not find or load the library. The original exception is handed
				// to the builder and the returned exception is thrown in its place, so the caller
				// sees the library's own exception type instead of DllNotFoundException.
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				// The library loaded but lacks this export. Each entry point is bound separately
				// on its first call, so other wrappers may still work while this one keeps
				// failing.
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Passes option through unchanged and assigns v only if the extern call returns. When an
		/// exception escapes, v is never read by the caller because control leaves through the
		/// throw.
		/// </summary>
		public static int ibask(int ud, int option, out int v)
		{
			try
			{ 
				return _ibask(ud, option, out v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards ud and v unchanged to ibcac and returns its int result.
		/// </summary>
		public static int ibcac(int ud, int v)
		{
			try
			{ 
				return _ibcac(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Single-argument wrapper around ibclr; the handle is not checked here.
		/// </summary>
		public static int ibclr(int ud)
		{
			try
			{ 
				return _ibclr(ud);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Text variant of ibcmd. The string is converted to ANSI by the marshaller, and count is
		/// not compared with the string length here.
		/// </summary>
		public static int ibcmd(int ud, string buffer, int count)
		{
			try
			{ 
				return _ibcmd(ud, buffer, count);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Binary variant of ibcmd for command bytes that may include zero values, which a string
		/// could not carry through ANSI marshalling.
		/// </summary>
		public static int ibcmd(int ud, byte[] buffer, int count)
		{
			try
			{ 
				return _ibcmd(ud, buffer, count);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Pointer variant. Because only an address crosses the boundary, the caller must keep the
		/// referenced memory valid for as long as the driver may use it; this wrapper returns as
		/// soon as the export returns.
		/// </summary>
		public static int ibcmda(int ud, IntPtr buffer, int count)
		{
			try
			{ 
				return _ibcmda(ud, buffer, count);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Option and value are forwarded unvalidated, so any range checking is left to the driver.
		/// </summary>
		public static int ibconfig(int ud, int option, int v)
		{
			try
			{ 
				return _ibconfig(ud, option, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// All six integers go to ibdev unvalidated, and the int that ibdev returns is handed back
		/// unchanged. No range check on pad, sad, tmo, eot or eos happens here.
		/// </summary>
		public static int ibdev(int boardID, int pad, int sad, int tmo, int eot, int eos)
		{
			try
			{ 
				return _ibdev(boardID, pad, sad, tmo, eot, eos);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The MarshalAs attribute on this managed parameter has no effect, since only the extern's
		/// declaration governs marshalling. The buffer must have Capacity of at least count.
		/// </summary>
		public static int ibdiag(int ud, [MarshalAs(UnmanagedType.LPStr)]StringBuilder buffer, int count)
		{
			try
			{ 
				return _ibdiag(ud, buffer, count);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards the setting v to ibdma unchanged.
		/// </summary>
		public static int ibdma(int ud, int v)
		{
			try
			{ 
				return _ibdma(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Input is marshalled as an ANSI string and Output as an ANSI buffer sized from its
		/// Capacity. The attribute on Output here is metadata only; the extern's own attribute does
		/// the marshalling.
		/// </summary>
		public static int ibexpert(int ud, int option, string Input, [MarshalAs(UnmanagedType.LPStr)]StringBuilder Output)
		{
			try
			{ 
				return _ibexpert(ud, option, Input, Output);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards v to ibeos unchanged and returns its result.
		/// </summary>
		public static int ibeos(int ud, int v)
		{
			try
			{ 
				return _ibeos(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards v to ibeot unchanged and returns its result.
		/// </summary>
		public static int ibeot(int ud, int v)
		{
			try
			{ 
				return _ibeot(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards v to ibgts unchanged and returns its result.
		/// </summary>
		public static int ibgts(int ud, int v)
		{
			try
			{ 
				return _ibgts(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards v to ibist unchanged and returns its result.
		/// </summary>
		public static int ibist(int ud, int v)
		{
			try
			{ 
				return _ibist(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Four ints pass straight through, Reserved included, which this wrapper does not force to
		/// any value.
		/// </summary>
		public static int iblck(int ud, int v, int LockWaitTime, int Reserved)
		{
			try
			{ 
				return _iblck(ud, v, LockWaitTime, Reserved);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards the wait time and the share value unchanged to iblockx.
		/// </summary>
		public static int iblockx(int ud, int LockWaitTime, int LockShareName)
		{
			try
			{ 
				return _iblockx(ud, LockWaitTime, LockShareName);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards ud to ibunlockx, the export bound separately from ibunlock further down.
		/// </summary>
		public static int ibunlockx(int ud)
		{
			try
			{ 
				return _ibunlockx(ud);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The line state comes back through result as a 16-bit value, and the driver's int result
		/// is returned.
		/// </summary>
		public static int iblines(int ud, out short result)
		{
			try
			{ 
				return _iblines(ud, out result);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The pad and sad values are forwarded as ints, and the listener flag returns by reference
		/// in listen.
		/// </summary>
		public static int ibln(int ud, int pad, int sad, out short listen)
		{
			try
			{ 
				return _ibln(ud, pad, sad, out listen);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Single-argument wrapper around ibloc.
		/// </summary>
		public static int ibloc(int ud)
		{
			try
			{ 
				return _ibloc(ud);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The callback and refdata are handed to the driver as given. The delegate must stay
		/// reachable from managed code while notifications can arrive, because nothing in this
		/// class stores it.
		/// </summary>
		public static int ibnotify(int ud, int mask, InternalNotifyCallbackFunction callback, object refdata )
		{
			try
			{ 
				return _ibnotify(ud, mask, callback, refdata );
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards v to ibonl unchanged and returns its result.
		/// </summary>
		public static int ibonl(int ud, int v)
		{
			try
			{ 
				return _ibonl(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards v to ibpad without a range check.
		/// </summary>
		public static int ibpad(int ud, int v)
		{
			try
			{ 
				return _ibpad(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Single-argument wrapper around ibpct.
		/// </summary>
		public static int ibpct(int ud)
		{
			try
			{ 
				return _ibpct(ud);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Option and value pass through unchanged to ibpoke.
		/// </summary>
		public static int ibpoke(int ud, int option, int v)
		{
			try
			{ 
				return _ibpoke(ud, option, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards v to ibppc unchanged.
		/// </summary>
		public static int ibppc(int ud, int v)
		{
			try
			{ 
				return _ibppc(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The array is the receive buffer. Count must not exceed buffer.Length, since the driver
		/// is told only count and nothing here compares the two.
		/// </summary>
		public static int ibrd(int ud, byte[] buffer, int count)
		{
			try
			{ 
				return _ibrd(ud, buffer, count);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Text receive into a StringBuilder. Give it a Capacity of at least count before calling,
		/// because the marshaller sizes the native buffer from Capacity and not from the count
		/// argument.
		/// </summary>
		public static int ibrd(int ud, [MarshalAs(UnmanagedType.LPStr)]StringBuilder buffer, int count)
		{
			try
			{ 
				return _ibrd(ud, buffer, count);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Receives into caller-owned memory at the given address. Nothing here tracks the buffer,
		/// so freeing it while the driver may still write there is up to the caller to avoid.
		/// </summary>
		public static int ibrda(int ud, IntPtr buffer, int count)
		{
			try
			{ 
				return _ibrda(ud, buffer, count);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The file name is marshalled as a null-terminated ANSI string. No file is opened or
		/// checked by this wrapper.
		/// </summary>
		public static int ibrdf(int ud, string filename)
		{
			try
			{ 
				return _ibrdf(ud, filename);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The single byte result is written into ppr by reference.
		/// </summary>
		public static int ibrpp(int ud, out byte ppr)
		{
			try
			{ 
				return _ibrpp(ud, out ppr);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards v to ibrsc unchanged.
		/// </summary>
		public static int ibrsc(int ud, int v)
		{
			try
			{ 
				return _ibrsc(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The one-byte result is written into spr by reference, and the int result is returned
		/// unchanged.
		/// </summary>
		public static int ibrsp(int ud, out byte spr)
		{
			try
			{ 
				return _ibrsp(ud, out spr);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards v to ibrsv unchanged.
		/// </summary>
		public static int ibrsv(int ud, int v)
		{
			try
			{ 
				return _ibrsv(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards v to ibsad without a range check.
		/// </summary>
		public static int ibsad(int ud, int v)
		{
			try
			{ 
				return _ibsad(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Single-argument wrapper around ibsic.
		/// </summary>
		public static int ibsic(int ud)
		{
			try
			{ 
				return _ibsic(ud);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Forwards v to ibsre unchanged.
		/// </summary>
		public static int ibsre(int ud, int v)
		{
			try
			{ 
				return _ibsre(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Single-argument wrapper around ibstop.
		/// </summary>
		public static int ibstop(int ud)
		{
			try
			{ 
				return _ibstop(ud);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The timeout value v passes through unvalidated.
		/// </summary>
		public static int ibtmo(int ud, int v)
		{
			try
			{ 
				return _ibtmo(ud, v);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Single-argument wrapper around ibtrg.
		/// </summary>
		public static int ibtrg(int ud)
		{
			try
			{ 
				return _ibtrg(ud);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The mask is forwarded unchanged. The calling thread stays in this method until the
		/// ibwait export returns, so the wait occupies the caller's thread.
		/// </summary>
		public static int ibwait(int ud, int mask)
		{
			try
			{ 
				return _ibwait(ud, mask);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Binary write: count bytes of buffer are offered to the driver, and count must not exceed
		/// buffer.Length.
		/// </summary>
		public static int ibwrt(int ud, byte[] buffer, int count)
		{
			try
			{ 
				return _ibwrt(ud, buffer, count);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Text write: the string is converted to ANSI by the marshaller, and count is forwarded
		/// without comparing it to the converted length.
		/// </summary>
		public static int ibwrt(int ud, string buffer, int count)
		{
			try
			{ 
				return _ibwrt(ud, buffer, count);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Writes from caller-owned memory at the given address. The memory must stay valid for as
		/// long as the driver may read it.
		/// </summary>
		public static int ibwrta(int ud, IntPtr buffer, int count)
		{
			try
			{ 
				return _ibwrta(ud, buffer, count);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The file name goes across as an ANSI string, and the int result is returned unchanged.
		/// </summary>
		public static int ibwrtf(int ud, string filename)
		{
			try
			{ 
				return _ibwrtf(ud, filename);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Single-argument wrapper around iblock; iblockx above is a separate export taking extra
		/// arguments.
		/// </summary>
		public static int iblock(int ud)
		{
			try
			{ 
				return _iblock(ud);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Single-argument wrapper around ibunlock.
		/// </summary>
		public static int ibunlock(int ud)
		{
			try
			{ 
				return _ibunlock(ud);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Reads the status word with no arguments. Every board-level wrapper below calls this
		/// right after its void export to produce its own return value.
		/// </summary>
		public static int ThreadIbsta()
		{
			try
			{ 
				return _ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Parameterless read of the error value, returned unchanged.
		/// </summary>
		public static int ThreadIberr()
		{
			try
			{ 
				return _ThreadIberr();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Parameterless read of the count value.
		/// </summary>
		public static int ThreadIbcnt()
		{
			try
			{ 
				return _ThreadIbcnt();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Parameterless read of the long count value.
		/// </summary>
		public static int ThreadIbcntl()
		{
			try
			{ 
				return _ThreadIbcntl();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Neither addrlist nor results carries a length across the boundary. The driver must find
		/// the end of addrlist from its contents, and results must be large enough for every entry
		/// the driver writes.
		/// </summary>
		public static int AllSpoll(int boardID, short[] addrlist, short[] results)
		{
			try
			{ 
				_AllSpoll(boardID, addrlist, results);
				// The export returns nothing, so the status read here becomes the result. It is
				// read before any other driver call on this thread so that it belongs to this
				// operation. If the void call throws, this line never runs.
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The single address goes as a short. The status returned comes from ThreadIbsta read
		/// after the call.
		/// </summary>
		public static int DevClear(int boardID, short address)
		{
			try
			{ 
				_DevClear(boardID, address);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The list is passed without a length, so its extent is decided on the native side from
		/// the array's contents.
		/// </summary>
		public static int DevClearList(int boardID, short[] addrlist)
		{
			try
			{ 
				_DevClearList(boardID, addrlist);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Same shape as DevClearList: a board number and an unsized address array, with status
		/// from ThreadIbsta afterwards.
		/// </summary>
		public static int EnableLocal(int boardID, short[] addrlist)
		{
			try
			{ 
				_EnableLocal(boardID, addrlist);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Same shape as EnableLocal, binding the EnableRemote export instead.
		/// </summary>
		public static int EnableRemote(int boardID, short[] addrlist)
		{
			try
			{ 
				_EnableRemote(boardID, addrlist);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Limit is the only size passed to the driver. Results must hold at least limit entries,
		/// or the driver can write past the end of the managed array.
		/// </summary>
		public static int FindLstn(int boardID, short[] addrlist, short[] results, int limit)
		{
			try
			{ 
				_FindLstn(boardID, addrlist, results, limit);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The device status comes back through dev_stat by reference. The return value is still
		/// the status word read after the call, not dev_stat.
		/// </summary>
		public static int FindRQS(int boardID, short[] addrlist, out short dev_stat)
		{
			try
			{ 
				_FindRQS(boardID, addrlist, out dev_stat);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The poll result arrives through result by reference, and the return value is the status
		/// from ThreadIbsta.
		/// </summary>
		public static int PPoll(int boardID, out short result)
		{
			try
			{ 
				_PPoll(boardID, out result);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The address and the two line settings are forwarded unchanged, and then the status is
		/// read.
		/// </summary>
		public static int PPollConfig(int boardID, short address, int dataLine, int lineSense)
		{
			try
			{ 
				_PPollConfig(boardID, address, dataLine, lineSense);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The unsized address array goes to PPollUnconfig. The C# name differs in case from the
		/// export name, which the DllImport maps explicitly.
		/// </summary>
		public static int PPollUnConfig(int boardID, short[] addrlist)
		{
			try
			{ 
				_PPollUnConfig(boardID, addrlist);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// A single address as a short, with status read afterwards.
		/// </summary>
		public static int PassControl(int boardID, short address)
		{
			try
			{ 
				_PassControl(boardID, address);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Byte overload: count must fit within buffer.Length, and the termination value is
		/// forwarded unchanged.
		/// </summary>
		public static int RcvRespMsg(int boardID, byte[] buffer, int count, int termination)
		{
			try
			{ 
				_RcvRespMsg(boardID, buffer, count, termination);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Text overload of RcvRespMsg. The StringBuilder needs Capacity of at least count, and the
		/// MarshalAs here is metadata only.
		/// </summary>
		public static int RcvRespMsg(int boardID, [MarshalAs(UnmanagedType.LPStr)]StringBuilder buffer, int count, int termination)
		{
			try
			{ 
				_RcvRespMsg(boardID, buffer, count, termination);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The status byte is returned through result as a 16-bit value, separate from the status
		/// word this wrapper returns.
		/// </summary>
		public static int ReadStatusByte(int boardID, short address, out short result)
		{
			try
			{ 
				_ReadStatusByte(boardID, address, out result);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Byte receive from one address. Count bounds the driver's writes and must not exceed
		/// buffer.Length.
		/// </summary>
		public static int Receive(int boardID, short address, byte[] buffer, int count, int termination)
		{
			try
			{ 
				_Receive(boardID, address, buffer, count, termination);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Text receive from one address into a StringBuilder whose Capacity must cover count.
		/// </summary>
		public static int Receive(int boardID, short address, [MarshalAs(UnmanagedType.LPStr)]StringBuilder buffer, int count, int termination)
		{
			try
			{ 
				_Receive(boardID, address, buffer, count, termination);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// A single address as a short, with status read after the call.
		/// </summary>
		public static int ReceiveSetup(int boardID, short address)
		{
			try
			{ 
				_ReceiveSetup(boardID, address);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The unsized address list is passed on, and status is read afterwards.
		/// </summary>
		public static int ResetSys(int boardID, short[] addrlist)
		{
			try
			{ 
				_ResetSys(boardID, addrlist);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Text send to one address. The string is marshalled as ANSI, count and eotMode are
		/// forwarded unchanged, and status is read after the call.
		/// </summary>
		public static int Send(int boardID, short address, string buffer, int count, int eotMode)
		{
			try
			{ 
				_Send(boardID, address, buffer, count, eotMode);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Binary send to one address, used when the data may contain zero bytes.
		/// </summary>
		public static int Send(int boardID, short address, byte[] buffer, int count, int eotMode)
		{
			try
			{ 
				_Send(boardID, address, buffer, count, eotMode);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Command bytes from buffer, with count forwarded unchanged. Only a byte[] form is bound
		/// for SendCmds.
		/// </summary>
		public static int SendCmds(int boardID, byte[] buffer, int count)
		{
			try
			{ 
				_SendCmds(boardID, buffer, count);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Binary data bytes with an eotMode forwarded as given.
		/// </summary>
		public static int SendDataBytes(int boardID, byte[] buffer, int count, int eotMode)
		{
			try
			{ 
				_SendDataBytes(boardID, buffer, count, eotMode);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Text form of SendDataBytes. The string is converted to ANSI, and count must describe the
		/// converted bytes.
		/// </summary>
		public static int SendDataBytes(int boardID, string buffer, int count, int eotMode)
		{
			try
			{ 
				_SendDataBytes(boardID, buffer, count, eotMode);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Takes only the board number, then reads status.
		/// </summary>
		public static int SendIFC(int boardID)
		{
			try
			{ 
				_SendIFC(boardID);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Takes only the board number, then reads status.
		/// </summary>
		public static int SendLLO(int boardID)
		{
			try
			{ 
				_SendLLO(boardID);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The byte[] data goes to every address in the unsized list. Count and eotMode pass
		/// through unchanged.
		/// </summary>
		public static int SendList(int boardID, short[] addrlist, byte[] buffer, int count, int eotMode)
		{
			try
			{ 
				_SendList(boardID, addrlist, buffer, count, eotMode);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Text form of SendList with the same unsized address list.
		/// </summary>
		public static int SendList(int boardID, short[] addrlist, string buffer, int count, int eotMode)
		{
			try
			{ 
				_SendList(boardID, addrlist, buffer, count, eotMode);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Passes the unsized address list, then reads status.
		/// </summary>
		public static int SendSetup(int boardID, short[] addrlist)
		{
			try
			{ 
				_SendSetup(boardID, addrlist);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Passes the unsized address list, then reads status.
		/// </summary>
		public static int SetRWLS(int boardID, short[] addrlist)
		{
			try
			{ 
				_SetRWLS(boardID, addrlist);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The 16-bit result comes back by reference, and the returned int is the status word, not
		/// the result.
		/// </summary>
		public static int TestSRQ(int boardID, out short result)
		{
			try
			{ 
				_TestSRQ(boardID, out result);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Results must be large enough for every entry the driver writes, since neither array's
		/// length is passed.
		/// </summary>
		public static int TestSys(int boardID, short[] addrlist, short[] results)
		{
			try
			{ 
				_TestSys(boardID, addrlist, results);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// A single address as a short, followed by the status read.
		/// </summary>
		public static int Trigger(int boardID, short address)
		{
			try
			{ 
				_Trigger(boardID, address);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The unsized address list is passed on, followed by the status read.
		/// </summary>
		public static int TriggerList(int boardID, short[] addrlist)
		{
			try
			{ 
				_TriggerList(boardID, addrlist);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// The calling thread stays in this method until the export returns. The result arrives by
		/// reference and the status is read afterwards.
		/// </summary>
		public static int WaitSRQ(int boardID, out short result)
		{
			try
			{ 
				_WaitSRQ(boardID, out result);
				return ThreadIbsta();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Must run before the getters below report anything but their zero defaults, because the
		/// getters only return fields that this call hands to the driver.
		/// </summary>
		public static int RegisterToGetGlobals()
		{
			try
			{ 
				// The static fields are passed as out arguments in the order status, error, count,
				// long count, so the driver receives references to them. The int returned is the
				// registration export's own result.
				return _RegisterGpibGlobalsForThread(out _globalStatus, out _globalError, out _globalCount, out _globalLongCount);
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Calls the unregister export and returns its int result. The four static fields are not
		/// reset and keep whatever values they last held.
		/// </summary>
		public static int UnRegisterToGetGlobals()
		{
			try
			{ 
				return _UnRegisterGpibGlobalsForThread();
			}
			catch (System.DllNotFoundException dllNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibNotFound(dllNotFoundException);
			} 
			catch (System.EntryPointNotFoundException operationNotFoundException)
			{
				throw Internal.LangIntExceptionBuilder.GpibOperationNotFound(operationNotFoundException);
			}
		}

		/// <summary>
		/// Returns _globalLongCount, the field tied to the fourth out argument of
		/// RegisterToGetGlobals. It holds zero until something writes to it, and no driver call is
		/// made here.
		/// </summary>
		public static int GetGlobalCount()
		{
			return _globalLongCount;
		}

		/// <summary>
		/// Returns the field bound to the second registration argument; no driver call is made.
		/// </summary>
		public static int GetGlobalError()
		{
			return _globalError;
		}

		/// <summary>
		/// Returns the field bound to the first registration argument. It is separate from
		/// ThreadIbsta, which asks the driver directly.
		/// </summary>
		public static int GetGlobalStatus()
		{
			return _globalStatus;
		}
	}
}   //  NationalInstruments.BRAROLIN.Internal
