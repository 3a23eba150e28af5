using System;
using System.Security.Permissions;
using System.Runtime.InteropServices;
using System.Text;
using NationalInstruments.BRAROLIN.Internal;

namespace NationalInstruments.BRAROLIN
{
	//Callback function type
	/// <summary>
	/// The NotifyCallbackFunction delegate defines the method signature the LangInt class expects for event notification.
	/// You may use any method name you wish, so long as it matches this method signature.
	/// </summary>
	public delegate int NotifyCallbackFunction
	(
		int ud,
		int callback_ibsta,
		int callback_iberr,
		int callback_ibcntl,
		object RefData
		);

	/// <summary>
	/// The LangInt class is a wrapper for an interface between board level kernel
	/// drivers (which provide full hardware control) and high level user drivers
	/// that provide a standardized programming interface.
	/// Use of these .NET classes eliminates the need to declare the ib* routines found
	/// in the Gpib32.dll or the Gpibsh32.dll
	/// </summary>
	public class LangInt : MarshalByRefObject, IDisposable
	{
		/// <summary>
		/// Default Constructor for the LangInt Class.  Initializes class handle members
		/// </summary>
		public LangInt ()
		{
			_disposed = false;
			_globalsRegistered = false;
			// Both assignments set the same field; the second has no further effect.
			this._globalsRegistered = false;

			// Registration happens once per instance here, so the global status properties work on
			// the constructing thread without extra setup.
			this.RegisterGlobals();

			// The delegate is stored in a field so it stays reachable while the driver holds a
			// pointer to it; a delegate the driver calls after collection would fault.
			_dllNotifyCallback = new InternalNotifyCallbackFunction (this.InternalLangIntNotifyCallback);
		}
		#region IDisposable and Finalize interface
		private bool _disposed;

		private bool _globalsRegistered;

		private InternalNotifyCallbackFunction _dllNotifyCallback;
		private NotifyCallbackFunction _currentNotifyCallback;
		private Object _dataPassedToNotify;

		/// <summary>
		/// Called by the garbage collector when the object is finalized.
		/// </summary>
		~LangInt()
		{
			// The finalizer and Dispose share one path; the flag set under the lock makes a second
			// call do nothing.
			this.Dispose();
		}

		/// <summary>
		/// Called by the programmer when they are finished using this class instance.
		/// </summary>
		public void Dispose()
		{
			//Dispose of the resources used by this LangInt instance
			this.Dispose(true);
			// Tell the framework not to call the finalizer because we've properly disposed of this instance.
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Dispose method for this instance of the LangInt Class
		/// </summary>
		/// <param name="disposing"></param>
		protected virtual void Dispose(bool disposing)
		{
			// Locking on this instance serializes Dispose with ibnotify and the notify callback,
			// which lock the same object.
			lock(this)
			// Allow multi-threaded access to the Dispose member function
			{
				// Dispose only flips the flag; it does not unregister globals or cancel a pending
				// notification, so the driver may still call back afterwards.
				if (!_disposed)
				// Only dispose of the resources if they haven't been disposed of previously
				{
					//Dispose of everything held in this instance.
					_disposed = true;
				}
			}
		}

		#endregion
		#region IbXXX functions

		// These functions are in alphabetical order
		//These are functions are the same as the non-portable IBIC equivalents

		/// <summary>
		/// Returns the current value of a particular GPIB option from a board or device descriptor
		/// </summary>
		/// <param name="ud">specifies the board or device being queried</param>
		/// <param name="option">which option to get the value of</param>
		/// <param name="val">a reference parameter that holds the current value for the option on exit</param>
		/// <returns>Contents of ibsta</returns>
		public int ibask (int ud, int option, out int val)
		{
			return (Gpib32Dll.ibask (ud, option, out val));
		}

		/// <summary>
		/// Takes control asynchronously. Puts an interface into the controller active state.
		/// </summary>
		/// <param name="ud">descriptor specifying the board that is to become the active controller</param>
		/// <param name="v">unused for NI-488.2 - use 0 to be PC compatible</param>
		/// <returns>Contents of ibsta</returns>
		public int ibcac (int ud, int v)
		{
			return (Gpib32Dll.ibcac (ud, v));
		}

		/// <summary>
		/// Clears the device
		/// </summary>
		/// <param name="ud">device descriptor for the device to clear (use the API that returned the device descriptor to begin with, do not use an ilfind result)</param>
		/// <returns>Contents of ibsta</returns>
		public int ibclr (int ud)
		{
			return (Gpib32Dll.ibclr (ud));
		}

		/// <summary>
		/// Write command data onto the bus
		/// </summary>
		/// <param name="ud">descriptor specifying board that sends commands</param>
		/// <param name="cmdbuf">a buffer containing the bus commands to send</param>
		/// <param name="count">the amount of bytes to actually send</param>
		/// <returns>Contents of ibsta</returns>
		public int ibcmd (int ud, String cmdbuf, int count)
		{
			return (Gpib32Dll.ibcmd (ud, cmdbuf, count));
		}

		/// <summary>
		/// Write command data onto the bus
		/// </summary>
		/// <param name="ud">descriptor specifying board that sends commands</param>
		/// <param name="cmdbuf">a buffer containing the bus commands to send</param>
		/// <returns>Contents of ibsta</returns>
		public int ibcmd (int ud, String cmdbuf)
		{
			// The length comes from the string itself, so a null cmdbuf throws
			// NullReferenceException before the driver is called.
			return (Gpib32Dll.ibcmd (ud, cmdbuf, cmdbuf.Length));
		}

		/// <summary>
		/// Write command data onto the bus
		/// </summary>
		/// <param name="ud">descriptor specifying board that sends commands</param>
		/// <param name="cmdbuf">a buffer containing the bus commands to send</param>
		/// <param name="count">the amount of bytes to actually send</param>
		/// <returns>Contents of ibsta</returns>
		public int ibcmd (int ud, byte[] cmdbuf, int count)
		{
			return (Gpib32Dll.ibcmd (ud, cmdbuf, count));
		}

		/// <summary>
		/// Write command data onto the bus
		/// </summary>
		/// <param name="ud">descriptor specifying board that sends commands</param>
		/// <param name="cmdbuf">a buffer containing the bus commands to send</param>
		/// <returns>Contents of ibsta</returns>
		public int ibcmd (int ud, byte[] cmdbuf)
		{
			// rdbuf length is used as the count, so an empty array sends zero bytes.
			return (Gpib32Dll.ibcmd (ud, cmdbuf, cmdbuf.Length));
		}

		/// <summary>
		/// Asynchronously writes command data bytes over the GPIB
		/// </summary>
		/// <param name="ud">descriptor specifying board that sends commands</param>
		/// <param name="wrtbufHandle">a buffer containing the bus commands to send (it is pinned and remains pinned until ibwait returns a completion event</param>
		/// <param name="count">the amount of bytes to actually send</param>
		/// <returns>Contents of ibsta</returns>
		public int ibcmda (int ud, GCHandle wrtbufHandle, int count)
		{
			// The handle must be pinned; AddrOfPinnedObject throws for a handle that was not
			// allocated as Pinned, and the buffer must stay pinned until completion is seen
			// through ibwait.
			return (Gpib32Dll.ibcmda (ud, wrtbufHandle.AddrOfPinnedObject (), count));
		}

		/// <summary>
		/// Changes the current value of a particular GPIB configuration option for a board or device descriptor
		/// </summary>
		/// <param name="ud">specifies the board or device whose option needs to be changed</param>
		/// <param name="option">which option to get the value of</param>
		/// <param name="val">the new value for the specified option</param>
		/// <returns>Contents of ibsta</returns>
		public int ibconfig (int ud, int option, int val)
		{
			return (Gpib32Dll.ibconfig (ud, option, val));
		}

		/// <summary>
		/// Creates and configures a unit descriptor for a device or configures a board for use
		/// </summary>
		/// <param name="BdIndx">interface board index (status byte mode asynch I/O logical unit number)</param>
		/// <param name="pad">primary GPIB address of the device</param>
		/// <param name="sad">secondary GPIB address of the device</param>
		/// <param name="tmo">timeout setting (Table 4-1)</param>
		/// <param name="eot">send EOI with last data byte/character of a write (0-Disable, 1-Enable)</param>
		/// <param name="eos">end-of-string termination method (0-None, 0x400-8th bit of EOS char is compared during read, 0x1400-Send EOI with EOS character during write, 0x1404-same as 0x1400 except that an EOI is sent after a write if the end of the write buffer is reached before the EOS char is encountered)</param>
		/// <returns>the unit descriptor</returns>
		public int ibdev (int BdIndx, int pad, int sad, int tmo, int eot, int eos)
		{
			return (Gpib32Dll.ibdev (BdIndx, pad, sad, tmo, eot, eos));
		}

		/// <summary>
		/// Creates and configures a unit descriptor for a device or configures a board for use
		/// </summary>
		/// <param name="BdIndx">interface board index (status byte mode asynch I/O logical unit number)</param>
		/// <param name="pad">primary GPIB address of the device</param>
		/// <param name="sad">secondary GPIB address of the device</param>
		/// <param name="tmo">timeout setting (Table 4-1)</param>
		/// <param name="eot">send EOI with last data byte/character of a write (0-Disable, 1-Enable)</param>
		/// <param name="eos">end-of-string termination method (0-None, 0x400-8th bit of EOS char is compared during read, 0x1400-Send EOI with EOS character during write, 0x1404-same as 0x1400 except that an EOI is sent after a write if the end of the write buffer is reached before the EOS char is encountered)</param>
		/// <param name="ud">the unit descriptor</param>
		/// <returns>the unit descriptor</returns>
		public int ibdev (int BdIndx, int pad, int sad, int tmo, int eot, int eos, out int ud)
		{
			ud = Gpib32Dll.ibdev (BdIndx, pad, sad, tmo, eot, eos);
			// The descriptor is both assigned to the out parameter and returned, so callers may
			// use either form.
			return ud;
		}

		/// <summary>
		/// Enables or disables direct I/O
		/// </summary>
		/// <param name="ud">specifies the interface or device</param>
		/// <param name="v">the direct I/O setting: 0-disable or 1-enable</param>
		/// <returns>Contents of ibsta</returns>
		public int ibdma (int ud, int v)
		{
			return (Gpib32Dll.ibdma (ud, v));
		}

		/// <summary>
		/// Selects the current end-of-string character that is sent at the end of every synchronous or asynchronous write that is performed using the specified device or interface
		/// </summary>
		/// <param name="ud">specifies the interface or device to effect</param>
		/// <param name="v">the end-of-string value</param>
		/// <returns>Contents of ibsta</returns>
		public int ibeos (int ud, int v)
		{
			return (Gpib32Dll.ibeos (ud, v));
		}

		/// <summary>
		/// Enables or disables use of the END message. When enabled, EOI is sent with the last data byte of every write performed that uses the specified device or interface
		/// </summary>
		/// <param name="ud">specifies the interface or device</param>
		/// <param name="v">the current END setting: 0-disabled or 1-enabled</param>
		/// <returns>Contents of ibsta</returns>
		public int ibeot (int ud, int v)
		{
			return (Gpib32Dll.ibeot (ud, v));
		}

		/// <summary>
		/// Returns a unit descriptor that can then be used as a parameter to any driver call that expects a board or device id (see Table 1 on page 14)
		/// </summary>
		/// <param name="udname">the name of a device or board</param>
		/// <returns>A unit descriptor that can be used as a parameter to any driver call that expects a board or device id</returns>
		public int ibfind (String udname)
		{
			return (Gpib32Dll.ibfind (udname));
		}

		/// <summary>
		/// Returns a unit descriptor that can then be used as a parameter to any driver call that expects a board or device id (see Table 1 on page 14)
		/// </summary>
		/// <param name="udname">the name of a device or board</param>
		/// <param name="ud">the returned unit descriptor</param>
		/// <returns>the unit descriptor</returns>
		public int ibfind (String udname, out int ud)
		{
			ud = Gpib32Dll.ibfind (udname);
			// Same value goes to ud and the return value.
			return ud;
		}

		/// <summary>
		/// Enables or disables shadow handshaking
		/// </summary>
		/// <param name="ud">specifies the interface or device to effect</param>
		/// <param name="v">enables or disables shadow handshaking: 0-disable or 1-enable</param>
		/// <returns>Contents of ibsta</returns>
		public int ibgts (int ud, int v)
		{
			return (Gpib32Dll.ibgts (ud, v));
		}

		/// <summary>
		/// Clears or sets the local message flag
		/// </summary>
		/// <param name="ud">specifies board or device to effect</param>
		/// <param name="v">clears or sets the local message flag: 0 clears the local message flag or 1 sets the local message flag</param>
		/// <returns>Contents of ibsta</returns>
		public int ibist (int ud, int v)
		{
			return (Gpib32Dll.ibist (ud, v));
		}

		/// <summary>
		/// Controls the availability of the specified device or interface for performing a multi-call synchronization sequence
		/// </summary>
		/// <param name="ud">specifies the interface or device to effect</param>
		/// <param name="v">enables or disables shadow handshaking: 0-free synchronous I/O or 1- synchronous I/O lock</param>
		/// <param name="LockWaitTime">Specifies to the driver the amount of time the ibclk call is to wait for the NI-488.2 lock to become available. Possible values are TNONE, T10us, T30us, T100us, T300us, T1ms, T3ms, T10ms, T30ms, T100ms, T300ms, T1s, T3s, T10s, T30s, T100s, T300s, T1000s</param>
		/// <param name="Reserved">reserved, not used</param>
		/// <returns>Contents of ibsta</returns>
		public int iblck (int ud, int v, int LockWaitTime, int Reserved)
		{
			return (Gpib32Dll.iblck (ud, v, LockWaitTime, Reserved));
		}

		/// <summary>
		/// The ibline routine gives you the ability to monitor the state of the 16 GPIB control and handshake signal lines. The IEEE 488 standard describes these 16 signals as: ATN, DAV, NDAC, NRFD, IFC, SRQ, REN, and EOI.
		/// </summary>
		/// <param name="ud">specifies the board to query</param>
		/// <param name="result">the state of the lines as a bit mask (16-bit value)</param>
		/// <returns>Contents of ibsta</returns>
		public int iblines (int ud, out short result)
		{
			return (Gpib32Dll.iblines (ud, out result));
		}

		/// <summary>
		/// Checks the listen state of a specified GPIB address
		/// </summary>
		/// <param name="ud">specifies the board to perform the check operation</param>
		/// <param name="pad">the GPIB address to check for listeners</param>
		/// <param name="sad">if > 0, the in-range secondary GPIB address to check for listeners</param>
		/// <param name="listen">returns true if the pad has listeners</param>
		/// <returns>Contents of ibsta</returns>
		public int ibln (int ud, int pad, int sad, out short listen)
		{
			return (Gpib32Dll.ibln (ud, pad, sad, out listen));
		}

		/// <summary>
		/// Goes to the local state asynchronously. Puts a device out of the remote state and restores local control of device front panel operations.
		/// </summary>
		/// <param name="ud">specifies the device to go to local</param>
		/// <returns>Contents of ibsta</returns>
		public int ibloc (int ud)
		{
			return (Gpib32Dll.ibloc (ud));
		}

		/// <summary>
		/// Call the user-defined routine when one or more events occur.
		/// </summary>
		/// <param name="ud">specifies the board or device instance to effect</param>
		/// <param name="mask">a mask containing the events that you are interested in</param>
		/// <param name="Callback">the routine that should be called when an enabled event occurs</param>
		/// <param name="RefData">the reference Data you want to pass to the callback</param>
		/// <returns>Contents of ibsta</returns>
		public int ibnotify (int ud, int mask, NotifyCallbackFunction Callback, Object RefData)
		{
			// The callback and its reference data are swapped under one lock so the notify handler
			// never reads a callback from one call with data from another.
			lock (this)
			// allow multithreaded access for passing off object to callback
			{
				// The reference data stays in managed memory and is never marshaled; the driver
				// receives null and the handler substitutes this stored object.
				this._dataPassedToNotify = RefData;

				// Only one user callback is kept per instance; a later ibnotify replaces the
				// earlier one for every descriptor this instance serves.
				this._currentNotifyCallback = Callback;

				// The driver is always given the same internal delegate, which forwards to
				// whatever user callback is current when the event fires.
				return Gpib32Dll.ibnotify (ud, mask, this._dllNotifyCallback, null);
			}
		}

		/// <summary>
		/// Takes a specific device online or offline
		/// </summary>
		/// <param name="ud">descriptor specifying device</param>
		/// <param name="v">set offline (0) or set online (1)</param>
		/// <returns>Contents of ibsta</returns>
		public int ibonl (int ud, int v)
		{
			return (Gpib32Dll.ibonl (ud, v));
		}

		/// <summary>
		/// Changes the current GPIB board or device descriptor address (see Table 1 on page 14).
		/// </summary>
		/// <param name="ud">specifies the board or device to effect</param>
		/// <param name="v">the GPIB address (0-30) to assign to the device instance that is specified by the ud parameter</param>
		/// <returns>Contents of ibsta</returns>
		public int ibpad (int ud, int v)
		{
			return (Gpib32Dll.ibpad (ud, v));
		}

		/// <summary>
		/// Returns the number of bytes sent or received by the last I/O call (does not include commands)
		/// </summary>
		/// <param name="ud">specifies the device or interface to access the count for</param>
		/// <returns>Contents of ibsta</returns>
		public int ibpct (int ud)
		{
			return (Gpib32Dll.ibpct (ud));
		}

		/// <summary>
		/// Initiates a write for a parallel poll response byte from a device (because devices can not send anything when they do not have active talker)
		/// </summary>
		/// <param name="ud">specifies the device to configure</param>
		/// <param name="v">the byte of data that is to be acquired from the device during the next serial poll cycle</param>
		/// <returns>Contents of ibsta</returns>
		public int ibppc (int ud, int v)
		{
			return (Gpib32Dll.ibppc (ud, v));
		}

		/// <summary>
		/// Reads data bytes from a device or an interface and stores the data in rdbuf
		/// Can not be used for asynchronous reads.
		/// </summary>
		/// <param name="ud">specifies the device or interface to read from</param>
		/// <param name="rdbuf">the buffer to read the data into</param>
		/// <param name="count">the number of bytes to read</param>
		/// <returns>Contents of ibsta</returns>
		public int ibrd (int ud, out String rdbuf, int count)
		{
			// The StringBuilder capacity is count, giving the driver room for count characters;
			// the string returned holds only what the driver filled in.
			StringBuilder receiveArea = new StringBuilder (count);
			int retValue = Gpib32Dll.ibrd (ud, receiveArea, count);
			// The string is built after the native call returns, so rdbuf is valid even when the
			// status reports an error or timeout.
			rdbuf = receiveArea.ToString ();
			return retValue;
		}

		/// <summary>
		/// Reads data bytes from a device or an interface and stores the data in rdbuf
		/// Can not be used for asynchronous reads.
		/// </summary>
		/// <param name="ud">specifies the device or interface to read from</param>
		/// <param name="rdbuf">the buffer to read the data into</param>
		/// <param name="count">the number of bytes to read</param>
		/// <returns>Contents of ibsta</returns>
		public int ibrd (int ud, byte[] rdbuf, int count)
		{
			return (Gpib32Dll.ibrd (ud, rdbuf, count));
		}

		/// <summary>
		/// Reads data bytes from a device or an interface and stores the data in rdbuf
		/// Can not be used for asynchronous reads.
		/// </summary>
		/// <param name="ud">specifies the device or interface to read from</param>
		/// <param name="rdbuf">the buffer to read the data into</param>
		/// <returns>Contents of ibsta</returns>
		public int ibrd (int ud, byte[] rdbuf)
		{
			// The whole array length is requested; a null array throws before the driver is
			// called.
			return (Gpib32Dll.ibrd (ud, rdbuf, rdbuf.Length));
		}

		/// <summary>
		/// Get a pinned handle to an asynchronous write buffer so that it is not moved while the write is in progress
		/// </summary>
		/// <param name="buffer">buffer to pin for the asynchronous write</param>
		/// <returns>a GCHandle to the pinned buffer</returns>
		public GCHandle GetAsyncWriteHandle (String buffer)
		{
			// The string is converted with ASCII encoding, so characters above 0x7F become '?' in
			// the pinned buffer.
			byte[] buffy = System.Text.Encoding.ASCII.GetBytes (buffer);
			// The handle pins a new array that only the handle references; the caller must free it
			// through FreeAsyncHandle after the write completes.
			return GCHandle.Alloc (buffy, GCHandleType.Pinned);
		}

		/// <summary>
		/// Get a pinned handle to an asynchronous write buffer so that it is not moved while the write is in progress
		/// </summary>
		/// <param name="buffer">buffer to pin for the asynchronous write</param>
		/// <returns>a GCHandle to the pinned buffer</returns>
		public GCHandle GetAsyncWriteHandle (byte[] buffer)
		{
			// Pinning keeps the caller's array from moving while the driver writes from it
			// asynchronously.
			return GCHandle.Alloc (buffer, GCHandleType.Pinned);
		}

		/// <summary>
		/// Allocates a byte array for your asynchronous read and returns
		/// a pinned GCHandle to it.  You may access the data buffer using the byte[]
		/// returned as the first parameter by this function.
		/// </summary>
		/// <param name="buffer">the byte array you will read to</param>
		/// <param name="count">the number of bytes you will read</param>
		/// <returns>a GCHandle to the read buffer</returns>
		public GCHandle GetAsyncReadHandle (out byte[] buffer, int count)
		{
			// The array is returned to the caller, who reads the data from it after ibwait reports
			// completion and before freeing the handle.
			buffer = new byte[count];
			return GCHandle.Alloc (buffer, GCHandleType.Pinned);
		}

		/// <summary>
		/// Reads data bytes to (the handle at) rdbufhandle from a device or an interface asynchronously
		/// </summary>
		/// <param name="ud">specifies the device or interface to read from</param>
		/// <param name="rdbufhandle">handle to the asynchronous read buffer</param>
		/// <param name="count">the number of bytes to read</param>
		/// <returns>Contents of ibsta</returns>
		public int ibrda (int ud, GCHandle rdbufhandle, int count)
		{
			// The driver fills the pinned memory after this call returns, so the handle must not
			// be freed until the operation completes or is stopped.
			return (Gpib32Dll.ibrda (ud, rdbufhandle.AddrOfPinnedObject (), count));
		}

		/// <summary>
		/// Frees a pinned asynchronous read/write buffer.
		/// </summary>
		/// <param name="handle">a GCHandle previously obtained by calling GetAsyncReadHandle or GetAsyncWriteHandle</param>
		public void FreeAsyncHandle (GCHandle handle)
		{
			// Freeing unpins the buffer; doing so while an asynchronous operation is pending lets
			// the collector move memory the driver still writes to.
			handle.Free ();
		}

		/// <summary>
		/// Reads data bytes from a device or an interface and stores the data in a file
		/// </summary>
		/// <param name="ud">specifies the device or interface to read from</param>
		/// <param name="filename">the name of the file in which to store the data</param>
		/// <returns>Contents of ibsta</returns>
		public int ibrdf (int ud, String filename)
		{
			// Require write and append access to files so the unmanaged GPIB driver has the appropriate access.
			FileIOPermission FileIOPerm = new FileIOPermission (PermissionState.None);
			// The demand covers all files rather than the named one, since the driver opens the
			// file outside managed code.
			FileIOPerm.AllFiles = FileIOPermissionAccess.Write | FileIOPermissionAccess.Append;
			// Demand throws SecurityException when any caller in the stack lacks the permission,
			// and the read is not started.
			FileIOPerm.Demand ();

			return (Gpib32Dll.ibrdf (ud, filename));
		}

		/// <summary>
		/// Performs a parallel poll of all GPIB devices at once, including the controller. This call places the status results in the low eight bits of the result field.
		/// </summary>
		/// <param name="ud">parallel poll option value for the device or interface</param>
		/// <param name="ppr">eight bits of data (a byte) returned from the board or device</param>
		/// <returns>Contents of ibsta</returns>
		public int ibrpp (int ud, out byte ppr)
		{
			return (Gpib32Dll.ibrpp (ud, out ppr));
		}

		/// <summary>
		/// Requests control or relinquishes control of GPIB
		/// </summary>
		/// <param name="ud">specifies the board that should request system control</param>
		/// <param name="v">determines if the board should request or relinquish control of the bus</param>
		/// <returns>Contents of ibsta</returns>
		public int ibrsc (int ud, int v)
		{
			return (Gpib32Dll.ibrsc (ud, v));
		}

		/// <summary>
		/// Returns a serial poll byte from a device
		/// </summary>
		/// <param name="ud">specifies the device to be read from</param>
		/// <param name="spr">the serial poll response byte that was read from the device</param>
		/// <returns>Contents of ibsta</returns>
		public int ibrsp (int ud, out byte spr)
		{
			return (Gpib32Dll.ibrsp (ud, out spr));
		}

		/// <summary>
		/// Sets/Clears bit 6 (RSV) in the serial poll response byte that is sent out when the controller conducts a serial poll and the device specified by the ud parameter has SRQ asserted
		/// </summary>
		/// <param name="ud">specifies the GPIB board that is affected</param>
		/// <param name="v">enter 0 to clear bit 6 in the serial poll response byte or a non-zero value to set bit 6 of the serial poll response byte</param>
		/// <returns>Contents of ibsta</returns>
		public int ibrsv (int ud, int v)
		{
			return (Gpib32Dll.ibrsv (ud, v));
		}

		/// <summary>
		/// Changes the active GPIB secondary address for a GPIB board or a device
		/// </summary>
		/// <param name="ud">specifies the board or device</param>
		/// <param name="v">the new secondary GPIB address for the board or device</param>
		/// <returns>Contents of ibsta</returns>
		public int ibsad (int ud, int v)
		{
			return (Gpib32Dll.ibsad (ud, v));
		}

		/// <summary>
		/// Takes control synchronously. Asserts IFC for at least 100 microseconds and sets REN.
		/// </summary>
		/// <param name="ud">specifies the board that will send IFC</param>
		/// <returns>Contents of ibsta</returns>
		public int ibsic (int ud)
		{
			return (Gpib32Dll.ibsic (ud));
		}

		/// <summary>
		/// Sets or clears the GPIB REN line on the controller
		/// </summary>
		/// <param name="ud">specifies the interface to use to control the REN line</param>
		/// <param name="v">the REN line is cleared (unasserted) if v is 0 or set when v is non-zero</param>
		/// <returns>Contents of ibsta</returns>
		public int ibsre (int ud, int v)
		{
			return (Gpib32Dll.ibsre (ud, v));
		}

		/// <summary>
		/// Stops the current asynchronous operation that is in progress for a specified device or interface without using ibwait
		/// </summary>
		/// <param name="ud">the device or board to stop its current asynchronous operation</param>
		/// <returns>Contents of ibsta</returns>
		public int ibstop (int ud)
		{
			return (Gpib32Dll.ibstop (ud));
		}

		/// <summary>
		/// Changes the current GPIB time-out setting for a specified device or interface
		/// </summary>
		/// <param name="ud">specifies the board or device to effect</param>
		/// <param name="v">the time-out value</param>
		/// <returns>Contents of ibsta</returns>
		public int ibtmo (int ud, int v)
		{
			return (Gpib32Dll.ibtmo (ud, v));
		}

		/// <summary>
		/// Triggers the selected device by sending the GPIB group execute trigger message to the device
		/// </summary>
		/// <param name="ud">specifies the device to trigger</param>
		/// <returns>Contents of ibsta</returns>
		public int ibtrg (int ud)
		{
			return (Gpib32Dll.ibtrg (ud));
		}

		/// <summary>
		/// Allows you to wait on one or more GPIB events. You can also use ibwait to cancel the outstanding asynchronous operation.
		/// </summary>
		/// <param name="ud">the device or interface to check</param>
		/// <param name="mask">contains a mask of the events that you want to wait for</param>
		/// <returns>Contents of ibsta</returns>
		public int ibwait (int ud, int mask)
		{
			// The status is returned directly; no global status is updated here.
			int status = Gpib32Dll.ibwait (ud, mask);
			return (status);
		}

		/// <summary>
		/// Writes data to a device or an interface
		/// Can not be used asynchronously by the portable .NET wrapper.
		/// </summary>
		/// <param name="ud">specifies the device or interface to write to</param>
		/// <param name="wrtbuf">the buffer from which to write the data</param>
		/// <param name="count">the number of bytes to write</param>
		/// <returns>Contents of ibsta</returns>
		public int ibwrt (int ud, String wrtbuf, int count)
		{
			return (Gpib32Dll.ibwrt (ud, wrtbuf, count));
		}

		/// <summary>
		/// Writes data to a device or an interface
		/// Can not be used asynchronously by the portable .NET wrapper.
		/// </summary>
		/// <param name="ud">specifies the device or interface to write to</param>
		/// <param name="wrtbuf">the buffer from which to write the data</param>
		/// <returns>Contents of ibsta</returns>
		public int ibwrt (int ud, String wrtbuf)
		{
			// The character count is used as the byte count, which matches only when each
			// character marshals to a single byte.
			return (Gpib32Dll.ibwrt (ud, wrtbuf, wrtbuf.Length));
		}

		/// <summary>
		/// Writes data to a device or an interface
		/// Can not be used asynchronously by the portable .NET wrapper.
		/// </summary>
		/// <param name="ud">specifies the device or interface to write to</param>
		/// <param name="wrtbuf">the buffer from which to write the data</param>
		/// <param name="count">the number of bytes to write</param>
		/// <returns>Contents of ibsta</returns>
		public int ibwrt (int ud, byte[] wrtbuf, int count)
		{
			return (Gpib32Dll.ibwrt (ud, wrtbuf, count));
		}

		/// <summary>
		/// Writes data to a device or an interface
		/// Can not be used asynchronously by the portable .NET wrapper.
		/// </summary>
		/// <param name="ud">specifies the device or interface to write to</param>
		/// <param name="wrtbuf">the buffer from which to write the data</param>
		/// <returns>Contents of ibsta</returns>
		public int ibwrt (int ud, byte[] wrtbuf)
		{
			// Sends the entire array; pass an explicit count to send a prefix.
			return (Gpib32Dll.ibwrt (ud, wrtbuf, wrtbuf.Length));
		}

		/// <summary>
		/// Asynchronously writes data bytes from (the handle at) wrtbuf to a device or interface.
		/// </summary>
		/// <param name="ud">specifies the device or interface to write to</param>
		/// <param name="wrtbufHandle">handle to the buffer from which to write the data</param>
		/// <param name="count">the number of bytes to write</param>
		/// <returns>Contents of ibsta</returns>
		public int ibwrta (int ud, GCHandle wrtbufHandle, int count)
		{
			return (Gpib32Dll.ibwrta (ud, wrtbufHandle.AddrOfPinnedObject (), count));
		}

		/// <summary>
		/// Writes data bytes from a file to a device or an interface
		/// </summary>
		/// <param name="ud">specifies the device or interface to write to</param>
		/// <param name="filename">the file from which the data is to be written</param>
		/// <returns>Contents of ibsta</returns>
		public int ibwrtf (int ud, String filename)
		{
			// Require read access to files so the unmanaged GPIB driver has the appropriate access.
			FileIOPermission FileIOPerm = new FileIOPermission (PermissionState.None);
			// Read access to all files is required because the native driver opens the source file
			// itself.
			FileIOPerm.AllFiles = FileIOPermissionAccess.Read;
			FileIOPerm.Demand ();

			return (Gpib32Dll.ibwrtf (ud, filename));
		}
		#endregion // IbXXX
		#region IlXXX functions

		// These functions are alphabetical
		// These are functions are the same as the non-portable IBIC equivalents

		/// <summary>
		/// Returns the current value of a particular GPIB option from a board or device descriptor
		/// </summary>
		/// <param name="ud">specifies the board or device being queried</param>
		/// <param name="option">which option to get the value of</param>
		/// <param name="val">a reference parameter that holds the current value for the option on exit</param>
		/// <returns>Contents of ibsta</returns>
		public int ilask (int ud, int option, out int val)
		{
			// The il methods delegate to the ib methods, so permission demands and buffer handling
			// happen only once.
			return (this.ibask (ud, option, out val));
		}

		/// <summary>
		/// Takes control asynchronously. Puts an interface into the controller active state.
		/// </summary>
		/// <param name="ud">descriptor specifying the board that is to become the active controller</param>
		/// <param name="v">unused for NI-488.2 - use 0 to be PC compatible</param>
		/// <returns>Contents of ibsta</returns>
		public int ilcac (int ud, int v)
		{
			return (this.ibcac (ud, v));
		}

		/// <summary>
		/// Write command data onto the bus
		/// </summary>
		/// <param name="ud">descriptor specifying board that sends commands</param>
		/// <param name="cmdbuf">a buffer containing the bus commands to send</param>
		/// <param name="count">the amount of bytes to actually send</param>
		/// <returns>Contents of ibsta</returns>
		public int ilcmd (int ud, String cmdbuf, int count)
		{
			return (this.ibcmd (ud, cmdbuf, count));
		}

		/// <summary>
		/// Write command data onto the bus
		/// </summary>
		/// <param name="ud">descriptor specifying board that sends commands</param>
		/// <param name="cmdbuf">a buffer containing the bus commands to send</param>
		/// <param name="count">the amount of bytes to actually send</param>
		/// <returns>Contents of ibsta</returns>
		public int ilcmd (int ud, byte[] cmdbuf, int count)
		{
			return (this.ibcmd (ud, cmdbuf, count));
		}

		/// <summary>
		/// Asynchronously writes command data bytes over the GPIB
		/// </summary>
		/// <param name="ud">descriptor specifying board that sends commands</param>
		/// <param name="wrtbufHandle">a buffer containing the bus commands to send (it is pinned and remains pinned until ibwait returns a completion event</param>
		/// <param name="count">the amount of bytes to actually send</param>
		/// <returns>Contents of ibsta</returns>
		public int ilcmda (int ud, GCHandle wrtbufHandle, int count)
		{
			return (this.ibcmda (ud, wrtbufHandle, count));
		}

		/// <summary>
		/// Clears the device
		/// </summary>
		/// <param name="ud">device descriptor for the device to clear (use the API that returned the device descriptor to begin with, do not use an ilfind result)</param>
		/// <returns>Contents of ibsta</returns>
		public int ilclr (int ud)
		{
			return (this.ibclr (ud));
		}

		/// <summary>
		/// Changes the current value of a particular GPIB configuration option for a board or device descriptor
		/// </summary>
		/// <param name="ud">specifies the board or device whose option needs to be changed</param>
		/// <param name="option">which option to get the value of</param>
		/// <param name="val">the new value for the specified option</param>
		/// <returns>Contents of ibsta</returns>
		public int ilconfig (int ud, int option, int val)
		{
			return (this.ibconfig (ud, option, val));
		}

		/// <summary>
		/// Creates and configures a unit descriptor for a device or configures a board for use
		/// </summary>
		/// <param name="BdIndx">interface board index (status byte mode asynch I/O logical unit number)</param>
		/// <param name="pad">primary GPIB address of the device</param>
		/// <param name="sad">secondary GPIB address of the device</param>
		/// <param name="tmo">timeout setting (Table 4-1)</param>
		/// <param name="eot">send EOI with last data byte/character of a write (0-Disable, 1-Enable)</param>
		/// <param name="eos">the end-of-string termination method (0-None, 0x400-8th bit of EOS char is compared during read, 0x1400-Send EOI with EOS character during write, 0x1404-same as 0x1400 except that an EOI is sent after a write if the end of the write buffer is reached before the EOS char is encountered)</param>
		/// <returns>the unit descriptor</returns>
		public int ildev (int BdIndx, int pad, int sad, int tmo, int eot, int eos)
		{
			return (this.ibdev (BdIndx, pad, sad, tmo, eot, eos));
		}

		/// <summary>
		/// Enables or disables direct I/O
		/// </summary>
		/// <param name="ud">specifies the interface or device</param>
		/// <param name="v">the direct I/O setting: 0-disable or 1-enable</param>
		/// <returns>Contents of ibsta</returns>
		public int ildma (int ud, int v)
		{
			return (this.ibdma (ud, v));
		}

		/// <summary>
		/// Selects the current end-of-string character that is sent at the end of every synchronous or asynchronous write that is performed using the specified device or interface
		/// </summary>
		/// <param name="ud">specifies the interface or device to effect</param>
		/// <param name="v">the end-of-string value</param>
		/// <returns>Contents of ibsta</returns>
		public int ileos (int ud, int v)
		{
			return (this.ibeos (ud, v));
		}

		/// <summary>
		/// Enables or disables use of the END message. When enabled, EOI is sent with the last data byte of every write performed that uses the specified device or interface
		/// </summary>
		/// <param name="ud">specifies the interface or device</param>
		/// <param name="v">the current END setting: 0-disable or 1-enable</param>
		/// <returns>Contents of ibsta</returns>
		public int ileot (int ud, int v)
		{
			return (this.ibeot (ud, v));
		}

		/// <summary>
		/// Returns a unit descriptor that can then be used as a parameter to any driver call that expects a board or device id (see Table 1 on page 14)
		/// </summary>
		/// <param name="udname">the name of a device or board</param>
		/// <returns>A unit descriptor that can be used as a parameter to any driver call that expects a board or device id</returns>
		public int ilfind (String udname)
		{
			return (this.ibfind (udname));
		}

		/// <summary>
		/// Enables or disables shadow handshaking
		/// </summary>
		/// <param name="ud">specifies the interface or device to effect</param>
		/// <param name="v">enables or disables shadow handshaking: 0-disable or 1-enable</param>
		/// <returns>Contents of ibsta</returns>
		public int ilgts (int ud, int v)
		{
			return (this.ibgts (ud, v));
		}

		/// <summary>
		/// Clears or sets the local message flag
		/// </summary>
		/// <param name="ud">specifies board or device to effect</param>
		/// <param name="v">clears or sets the local message flag: 0 clears the local message flag or 1 sets the local message flag</param>
		/// <returns>Contents of ibsta</returns>
		public int ilist (int ud, int v)
		{
			return (this.ibist (ud, v));
		}

		/// <summary>
		/// Controls the availability of the specified device or interface for performing a multi-call synchronization sequence
		/// </summary>
		/// <param name="ud">specifies the interface or device to effect</param>
		/// <param name="v">enables or disables shadow handshaking: 0-free synchronous I/O or 1- synchronous I/O lock</param>
		/// <param name="LockWaitTime">Specifies to the driver the amount of time the ibclk call is to wait for the NI-488.2 lock to become available.  Possible values are TNONE, T10us, T30us, T100us, T300us, T1ms, T3ms, T10ms, T30ms, T100ms, T300ms, T1s, T3s, T10s, T30s, T100s, T300s, T1000s</param>
		/// <param name="Reserved">reserved, not used</param>
		/// <returns>Contents of ibsta</returns>
		public int illck (int ud, int v, int LockWaitTime, int Reserved)
		{
			return (this.iblck (ud, v, LockWaitTime, Reserved));
		}

		/// <summary>
		/// The illines routine gives you the ability to monitor the state of the 16 GPIB control and handshake signal lines. The IEEE 488 standard describes these 16 signals as: ATN, DAV, NDAC, NRFD, IFC, SRQ, REN, and EOI.
		/// </summary>
		/// <param name="ud">specifies the board to query</param>
		/// <param name="result">the state of the lines as a bit mask (16-bit value)</param>
		/// <returns>Contents of ibsta</returns>
		public int illines (int ud, out short result)
		{
			return (this.iblines (ud, out result));
		}

		/// <summary>
		/// Checks the listen state of a specified GPIB address
		/// </summary>
		/// <param name="ud">specifies the board to perform the check operation</param>
		/// <param name="pad">the GPIB address to check for listeners</param>
		/// <param name="sad">if > 0, the in-range secondary GPIB address to check for listeners</param>
		/// <param name="listen">returns true if the pad has listeners</param>
		/// <returns>Contents of ibsta</returns>
		public int illn (int ud, int pad, int sad, out short listen)
		{
			return (this.ibln (ud, pad, sad, out listen));
		}

		/// <summary>
		/// Goes to the local state asynchronously. Puts a device out of the remote state and restores local control of device front panel operations.
		/// </summary>
		/// <param name="ud">specifies the device to go to local</param>
		/// <returns>Contents of ibsta</returns>
		public int illoc (int ud)
		{
			return (this.ibloc (ud));
		}

		/// <summary>
		/// Call the user-defined routine when one or more events occur.
		/// </summary>
		/// <param name="ud">specifies the board or device instance to effect</param>
		/// <param name="mask">a mask containing the events that you are interested in</param>
		/// <param name="Callback">the routine that should be called when an enabled event occurs</param>
		/// <param name="RefData">the reference Data you want to pass to the callback</param>
		/// <returns>Contents of ibsta</returns>
		public int ilnotify (int ud, int mask, NotifyCallbackFunction Callback, Object RefData)
		{
			// Going through ibnotify keeps the same lock and callback forwarding for both naming
			// styles.
			return (this.ibnotify (ud, mask, Callback, RefData));
		}

		/// <summary>
		/// Takes a specific device online or offline
		/// </summary>
		/// <param name="ud">descriptor specifying device</param>
		/// <param name="v">set offline (0) or set online (1)</param>
		/// <returns>Contents of ibsta</returns>
		public int ilonl (int ud, int v)
		{
			return (this.ibonl (ud, v));
		}

		/// <summary>
		/// Changes the current GPIB board or device descriptor address (see Table 1 on page 14).
		/// </summary>
		/// <param name="ud">specifies the board or device to effect</param>
		/// <param name="v">the GPIB address (0-30) to assign to the device instance that is specified by the ud parameter</param>
		/// <returns>Contents of ibsta</returns>
		public int ilpad (int ud, int v)
		{
			return (this.ibpad (ud, v));
		}

		/// <summary>
		/// Returns the number of bytes sent or received by the last I/O call (does not include commands)
		/// </summary>
		/// <param name="ud">specifies the device or interface to access the count for</param>
		/// <returns>Contents of ibsta</returns>
		public int ilpct (int ud)
		{
			return (this.ibpct (ud));
		}

		/// <summary>
		/// Initiates a write for a parallel poll response byte from a device (because devices can not send anything when they do not have active talker)
		/// </summary>
		/// <param name="ud">specifies the device to configure</param>
		/// <param name="v">the byte of data that is to be acquired from the device during the next serial poll cycle</param>
		/// <returns>Contents of ibsta</returns>
		public int ilppc (int ud, int v)
		{
			return (this.ibppc (ud, v));
		}

		/// <summary>
		/// Reads data bytes from a device or an interface and stores the data in rdbuf
		/// Can not be used for asynchronous reads.
		/// </summary>
		/// <param name="ud">specifies the device or interface to read from</param>
		/// <param name="rdbuf">the buffer to read the data into</param>
		/// <param name="count">the number of bytes to read</param>
		/// <returns>Contents of ibsta</returns>
		public int ilrd (int ud, out String rdbuf, int count)
		{
			return (this.ibrd (ud, out rdbuf, count));
		}

		/// <summary>
		/// Reads data bytes from a device or an interface and stores the data in rdbuf
		/// Can not be used for asynchronous reads.
		/// </summary>
		/// <param name="ud">specifies the device or interface to read from</param>
		/// <param name="rdbuf">the buffer to read the data into</param>
		/// <param name="count">the number of bytes to read</param>
		/// <returns>Contents of ibsta</returns>
		public int ilrd (int ud, byte[] rdbuf, int count)
		{
			return (this.ibrd (ud, rdbuf, count));
		}

		/// <summary>
		/// Reads data bytes to (the handle at) rdbufhandle from a device or an interface asynchronously
		/// </summary>
		/// <param name="ud">specifies the device or interface to read from</param>
		/// <param name="rdbufhandle">the buffer to read the data into</param>
		/// <param name="count">the number of bytes to read</param>
		/// <returns>Contents of ibsta</returns>
		public int ilrda (int ud, GCHandle rdbufhandle, int count)
		{
			return (this.ibrda (ud, rdbufhandle, count));
		}

		/// <summary>
		/// Reads data bytes from a device or an interface and stores the data in a file
		/// </summary>
		/// <param name="ud">specifies the device or interface to read from</param>
		/// <param name="filename">the name of the file in which to store the data</param>
		/// <returns>Contents of ibsta</returns>
		public int ilrdf (int ud, String filename)
		{
			// ibrdf performs the file permission demand for this path as well.
			return (this.ibrdf (ud, filename));
		}

		/// <summary>
		/// Performs a parallel poll of all GPIB devices at once, including the controller. This call places the status results in the low eight bits of the result field.
		/// </summary>
		/// <param name="ud">parallel poll option value for the device or interface</param>
		/// <param name="ppr">eight bits of data (a byte) returned from the board or device</param>
		/// <returns>Contents of ibsta</returns>
		public int ilrpp (int ud, out byte ppr)
		{
			return (this.ibrpp (ud, out ppr));
		}

		/// <summary>
		/// Requests control or relinquishes control of GPIB
		/// </summary>
		/// <param name="ud">specifies the board that should request system control</param>
		/// <param name="v">determines if the board should request or relinquish control of the bus</param>
		/// <returns>Contents of ibsta</returns>
		public int ilrsc (int ud, int v)
		{
			return (this.ibrsc (ud, v));
		}

		/// <summary>
		/// Returns a serial poll byte from a device
		/// </summary>
		/// <param name="ud">specifies the device to be read from</param>
		/// <param name="spr">the serial poll response byte that was read from the device</param>
		/// <returns>Contents of ibsta</returns>
		public int ilrsp (int ud, out byte spr)
		{
			return (this.ibrsp (ud, out spr));
		}

		/// <summary>
		/// Sets/Clears bit 6 (RSV) in the serial poll response byte that is sent out when the controller conducts a serial poll and the device specified by the ud parameter has SRQ asserted
		/// </summary>
		/// <param name="ud">specifies the GPIB board that is affected</param>
		/// <param name="v">enter 0 to clear bit 6 in the serial poll response byte or a non-zero value to set bit 6 of the serial poll response byte</param>
		/// <returns>Contents of ibsta</returns>
		public int ilrsv (int ud, int v)
		{
			return (this.ibrsv (ud, v));
		}

		/// <summary>
		/// Changes the active GPIB secondary address for a GPIB board or a device
		/// </summary>
		/// <param name="ud">specifies the board or device</param>
		/// <param name="v">the new secondary GPIB address for the board or device</param>
		/// <returns>Contents of ibsta</returns>
		public int ilsad (int ud, int v)
		{
			return (this.ibsad (ud, v));
		}

		/// <summary>
		/// Takes control synchronously. Asserts IFC for at least 100 microseconds and sets REN.
		/// </summary>
		/// <param name="ud">specifies the board that will send IFC</param>
		/// <returns>Contents of ibsta</returns>
		public int ilsic (int ud)
		{
			return (this.ibsic (ud));
		}

		/// <summary>
		/// Sets or clears the GPIB REN line on the controller
		/// </summary>
		/// <param name="ud">specifies the interface to use to control the REN line</param>
		/// <param name="v">the REN line is cleared (unasserted) if v is 0 or set when v is non-zero</param>
		/// <returns>Contents of ibsta</returns>
		public int ilsre (int ud, int v)
		{
			return (this.ibsre (ud, v));
		}

		/// <summary>
		/// Stops the current asynchronous operation that is in progress for a specified device or interface without using ibwait
		/// </summary>
		/// <param name="ud">the device or board to stop its current asynchronous operation</param>
		/// <returns>Contents of ibsta</returns>
		public int ilstop (int ud)
		{
			return (this.ibstop (ud));
		}

		/// <summary>
		/// Changes the current GPIB time-out setting for a specified device or interface
		/// </summary>
		/// <param name="ud">specifies the board or device to effect</param>
		/// <param name="v">the time-out value</param>
		/// <returns>Contents of ibsta</returns>
		public int iltmo (int ud, int v)
		{
			return (this.ibtmo (ud, v));
		}

		/// <summary>
		/// Triggers the selected device by sending the GPIB group execute trigger message to the device
		/// </summary>
		/// <param name="ud">specifies the device to trigger</param>
		/// <returns>Contents of ibsta</returns>
		public int iltrg (int ud)
		{
			return (this.ibtrg (ud));
		}

		/// <summary>
		/// Allows you to wait on one or more GPIB events. You can also use ibwait to cancel the outstanding asynchronous operation.
		/// </summary>
		/// <param name="ud">the device or interface to check</param>
		/// <param name="mask">contains a mask of the events that you want to wait for</param>
		/// <returns>Contents of ibsta</returns>
		public int ilwait (int ud, int mask)
		{
			return (this.ibwait (ud, mask));
		}

		/// <summary>
		/// Writes data to a device or an interface
		/// Can not be used asynchronously by the portable .NET wrapper.
		/// </summary>
		/// <param name="ud">specifies the device or interface to write to</param>
		/// <param name="wrtbuf">the buffer from which to write the data</param>
		/// <param name="count">the number of bytes to write</param>
		/// <returns>Contents of ibsta</returns>
		public int ilwrt (int ud, String wrtbuf, int count)
		{
			return (this.ibwrt (ud, wrtbuf, count));
		}

		/// <summary>
		/// Writes data to a device or an interface
		/// Can not be used asynchronously by the portable .NET wrapper.
		/// </summary>
		/// <param name="ud">specifies the device or interface to write to</param>
		/// <param name="wrtbuf">the buffer from which to write the data</param>
		/// <param name="count">the number of bytes to write</param>
		/// <returns>Contents of ibsta</returns>
		public int ilwrt (int ud, byte[] wrtbuf, int count)
		{
			return (this.ibwrt (ud, wrtbuf, count));
		}

		/// <summary>
		/// Asynchronously writes data bytes from (the handle at) wrtbuf to a device or interface.
		/// </summary>
		/// <param name="ud">specifies the device or interface to write to</param>
		/// <param name="wrtbufHandle">the buffer from which to write the data</param>
		/// <param name="count">the number of bytes to write</param>
		/// <returns>Contents of ibsta</returns>
		public int ilwrta (int ud, GCHandle wrtbufHandle, int count)
		{
			return (this.ibwrta (ud, wrtbufHandle, count));
		}

		/// <summary>
		/// Writes data bytes from a file to a device or an interface
		/// </summary>
		/// <param name="ud">specifies the device or interface to write to</param>
		/// <param name="filename">the file from which the data is to be written</param>
		/// <returns>Contents of ibsta</returns>
		public int ilwrtf (int ud, String filename)
		{
			// ibwrtf performs the read permission demand for this path as well.
			return (this.ibwrtf (ud, filename));
		}
		#endregion // IlXXX

		#region Driver DLLs
		/// <summary>
		/// Synchronously writes Serial Poll Enable [SPE] to all listening addresses, conducts a serial poll of each address, and unaddresses the devices.
		/// </summary>
		/// <param name="BoardID">the board to be polled</param>
		/// <param name="addrlist">the addr list to be polled</param>
		/// <param name="resultlist">the results from the poll</param>
		public void AllSpoll (int BoardID, short[] addrlist, short[] resultlist)
		{
			// These methods return nothing; status must be read from ibsta or the Thread
			// properties after the call.
			Gpib32Dll.AllSpoll (BoardID, addrlist, resultlist);
		}

		/// <summary>
		/// Addresses the list of listeners as talkers and listeners. Addresses the controller to listen. Sends the Selected Device Clear (SDC) universal command, then unaddresses all devices.
		/// </summary>
		/// <param name="BoardID">specifies the board to perform the clear</param>
		/// <param name="address">an address to perform the clear on</param>
		public void DevClear (int BoardID, short address)
		{
			Gpib32Dll.DevClear (BoardID, address);
		}

		/// <summary>
		/// Addresses the list of listeners as talkers and listeners. Addresses the controller to listen. Sends the Selected Device Clear (SDC) universal command, then unaddresses all devices
		/// </summary>
		/// <param name="BoardID">specifies the board to perform the clear</param>
		/// <param name="addrlist">the address list to perform the clear on</param>
		public void DevClearList (int BoardID, short[] addrlist)
		{
			Gpib32Dll.DevClearList (BoardID, addrlist);
		}

		/// <summary>
		/// Puts GPIB devices in the Local state. Addresses the system controller as the listener, puts REN line true, and then unaddresses the listener.
		/// </summary>
		/// <param name="BoardID">specifies the board to perform the operation</param>
		/// <param name="addrlist">the address list to perform the action on</param>
		public void EnableLocal (int BoardID, short[] addrlist)
		{
			Gpib32Dll.EnableLocal (BoardID, addrlist);
		}

		/// <summary>
		/// Puts the asserts the REN line, addresses the listeners and then unaddresses the listeners
		/// </summary>
		/// <param name="BoardID">specifies the board to assert the REN line</param>
		/// <param name="addrlist">the address list to be addressed/unaddressed</param>
		public void EnableRemote (int BoardID, short[] addrlist)
		{
			Gpib32Dll.EnableRemote (BoardID, addrlist);
		}

		/// <summary>
		/// Returns a list of devices that are found to be addressed to listen. It actually affects the state of all the devices on the bus because it performs addressing to test for the listeners and leaves all devices unaddressed when the operation is complete
		/// </summary>
		/// <param name="BoardID">specifies the board to find the listeners on</param>
		/// <param name="padlist">the list of addresses to be tested (terminated with a [pad,0] pair)</param>
		/// <param name="resultlist">the list that is returned by the routine after it has completed the testing of the GPIB addresses in the list</param>
		/// <param name="limit">the maximum number of listeners that can be accommodated by the list that is returned in the last parameter (96)</param>
		public void FindLstn (int BoardID, short[] padlist, short[] resultlist, int limit)
		{
			Gpib32Dll.FindLstn (BoardID, padlist, resultlist, limit);
		}

		/// <summary>
		/// Returns a list of devices that are found to have their SRQ line asserted. This call does not affect the state of the bus. It simply uses a serial poll to find out the SRQ line state from all of the devices in the list that is passed as a parameter to this call
		/// </summary>
		/// <param name="BoardID">specifies the interface or device to effect. Secondary addressing must apply to all devices tested by the ldBrdID routine. This driver call compares and polls only those devices in addrlist that have this secondary addressing.</param>
		/// <param name="addrlist">identifies the list of GPIB devices to test</param>
		/// <param name="result">the address of any device that requests service, or 0</param>
		public void FindRQS (int BoardID, short[] addrlist, out short result)
		{
			Gpib32Dll.FindRQS (BoardID, addrlist, out result);
		}

		/// <summary>
		/// Allows the GPIB board to pass control to a specified device
		/// </summary>
		/// <param name="BoardID">the board to reside</param>
		/// <param name="address">the device to which control is to be passed</param>
		public void PassControl (int BoardID, short address)
		{
			Gpib32Dll.PassControl (BoardID, address);
		}

		/// <summary>
		/// Returns the result of the GPIB Parallel Poll. This call places the status results in the low eight bits of the result field. The polling method is designed to maximize speed in a multi-tasking system and does not render a system inactive while waiting for a response.
		/// </summary>
		/// <param name="BoardID">specifies the interface or device to effect</param>
		/// <param name="result">result buffer, contains the results of the parallel poll</param>
		public void PPoll (int BoardID, out short result)
		{
			Gpib32Dll.PPoll (BoardID, out result);
		}

		/// <summary>
		/// Configures the completion byte for a device that has been configured for parallel poll responses during a parallel poll
		/// </summary>
		/// <param name="BoardID">specifies the interface to which the device is connected</param>
		/// <param name="address">the address of the device to configure</param>
		/// <param name="dataline">the number of the data line (1 <= line <= 8) that should be set as the PIST response for the device. NI-488.2 will program the specified device to respond to a parallel poll with this data line having a value equal to line_sense.</param>
		/// <param name="lineSense">the logical sense of the data line that the driver will program the specified device to respond with during a parallel poll. The value is 0 if the data line should be a logical 0 or the value is non-zero if the data line should be a logical 1.</param>
		public void PPollConfig (int BoardID, short address, int dataline, int lineSense)
		{
			Gpib32Dll.PPollConfig (BoardID, address, dataline, lineSense);
		}

		/// <summary>
		/// Removes a GPIB device from the list of devices that are configured to respond to a parallel poll when the polled is conducted.
		/// Removes devices previously configured for parallel poll responses (See ibppc and ThreadIbppc descriptions) from the list of devices that the controller will conduct a parallel poll for during the next call to PPoll to determine status. The driver will send a Parallel Poll Disable (PPD) message to the devices contained in the device list.
		/// </summary>
		/// <param name="BoardID">specifies the board that has active control over the devices that the routine will remove from poll configuration list</param>
		/// <param name="addrlist">a list of GPIB addresses that identifies the devices to remove from the Parallel poll configuration</param>
		public void PPollUnConfig (int BoardID, short[] addrlist)
		{
			Gpib32Dll.PPollUnConfig (BoardID, addrlist);
		}

		/// <summary>
		/// Receives response system messages from other GPIB interfaces on the bus
		/// </summary>
		/// <param name="BoardID">specifies the interface with which the device is to address as a listener.</param>
		/// <param name="buffer">buffer that contains the system response data bytes to receive from the bus</param>
		/// <param name="count">the maximum number of bytes to receive from the bus</param>
		/// <param name="termination">the desired termination method is specified. The value is NLend to terminate the read with a newline character, DABend to terminate the read when the count byte is read or a failure condition is encountered, or STOPend to terminate the read when EOI is asserted.</param>
		public void RcvRespMsg (int BoardID, byte[] buffer, int count, int termination)
		{
			Gpib32Dll.RcvRespMsg (BoardID, buffer, count, termination);
		}

		/// <summary>
		/// Receives response system messages from other GPIB interfaces on the bus
		/// </summary>
		/// <param name="BoardID">specifies the interface with which the device is to address as a listener.</param>
		/// <param name="buffer">buffer that contains the system response data bytes to receive from the bus</param>
		/// <param name="count">the maximum number of bytes to receive from the bus</param>
		/// <param name="termination">the desired termination method is specified. The value is NLend to terminate the read with a newline character, DABend to terminate the read when the count byte is read or a failure condition is encountered, or STOPend to terminate the read when EOI is asserted.</param>
		public void RcvRespMsg (int BoardID, out String buffer, int count, int termination)
		{
			// As with the string ibrd overload, capacity equals the maximum byte count the driver
			// may write.
			StringBuilder localBuffer = new StringBuilder (count);
			Gpib32Dll.RcvRespMsg (BoardID, localBuffer, count, termination);
			buffer = localBuffer.ToString ();
		}

		/// <summary>
		/// This routine allows for async reads from byte values on the bus
		/// </summary>
		/// <param name="BoardID">specifies the interface with which the device is to address as a listener</param>
		/// <param name="address">the address of a device that is currently addressed as a listener</param>
		/// <param name="result">the result buffer contains the device status byte that it obtains from the addressed device</param>
		public void ReadStatusByte (int BoardID, short address, out short result)
		{
			Gpib32Dll.ReadStatusByte (BoardID, address, out result);
		}

		/// <summary>
		/// Receives data bytes from a specific device. Buffer contains the data values that have been obtained from the device.
		/// </summary>
		/// <param name="BoardID">specifies the interface with which the device is to address as a listener</param>
		/// <param name="address">the address of a device that is currently addressed as a listener</param>
		/// <param name="buffer">contains the data values that have been obtained from the device</param>
		/// <param name="count">the maximum number of data bytes that can be received and returned in the returned buffer</param>
		/// <param name="termination">the desired termination method is specified. The value is NLend to terminate the read with a newline character, DABend to terminate the read when the count byte is read or a failure condition is encountered, or STOPend to terminate the read when EOI is asserted.</param>
		public void Receive (int BoardID, short address, byte[] buffer, int count, int termination)
		{
			Gpib32Dll.Receive (BoardID, address, buffer, count, termination);
		}

		/// <summary>
		/// Receives data bytes from a specific device. Buffer contains the data values that have been obtained from the device.
		/// </summary>
		/// <param name="BoardID">specifies the interface with which the device is to address as a listener</param>
		/// <param name="address">the address of a device that is currently addressed as a listener</param>
		/// <param name="buffer">contains the data values that have been obtained from the device</param>
		/// <param name="count">the maximum number of data bytes that can be received and returned in the returned buffer</param>
		/// <param name="termination">the desired termination method is specified. The value is NLEnd to terminate the read with a newline character, DABend to terminate the read when the specified number of data bytes have been read, or STOPend to terminate the read when EOI is asserted</param>
		public void Receive (int BoardID, short address, out String buffer, int count, int termination)
		{
			// The buffer is sized to count so the driver cannot write past it for a read of at
			// most count bytes.
			StringBuilder localBuffer = new StringBuilder (count);
			Gpib32Dll.Receive (BoardID, address, localBuffer, count, termination);
			buffer = localBuffer.ToString ();
		}

		/// <summary>
		/// Addresses the interface as a talker and addresses the specified device as a listener. After finishing the set-up operation, this routine do not terminate the addressing of what it selected to talk so that it can send data.
		/// </summary>
		/// <param name="BoardID">specifies the interface to be selected to talk</param>
		/// <param name="address">the address of the device to be addressed as the listener</param>
		public void ReceiveSetup (int BoardID, short address)
		{
			Gpib32Dll.ReceiveSetup (BoardID, address);
		}

		/// <summary>
		/// Sets devices in the specified list to a known quiescent state by transmitting the GPIB DCL, SDC, or PPU universal command.
		/// </summary>
		/// <param name="BoardID">specifies the board to perform this sequence</param>
		/// <param name="addrlist">identifies the list of GPIB devices to perform the Reset Sequence Function</param>
		public void ResetSys (int BoardID, short[] addrlist)
		{
			Gpib32Dll.ResetSys (BoardID, addrlist);
		}

		/// <summary>
		/// Addresses the interface as a talker and the specified device as a listener. Then sends the bytes from buffer out the GPIB. Releases ATN and addresses the controller and the specified device to listen.
		/// </summary>
		/// <param name="BoardID">specifies the board to use to send the data out the GPIB</param>
		/// <param name="address">the talker to use to send data to</param>
		/// <param name="buffer">the bytes to send</param>
		/// <param name="count">the number of bytes to send from the buffer</param>
		/// <param name="eotmode">determines whether or not EOI should be sent with the last byte in buffer. 0 means do not send an EOI and 1 means send an EOI. With the ldCOM routine, EOI should always be sent because that is the standard mechanism for an instrument to signal the end of a command string.</param>
		public void Send (int BoardID, short address, byte[] buffer, int count, int eotmode)
		{
			Gpib32Dll.Send (BoardID, address, buffer, count, eotmode);
		}

		/// <summary>
		/// Addresses the interface as a talker and the specified device as a listener. Then sends the bytes from buffer out the GPIB. Releases ATN and addresses the controller and the specified device to listen.
		/// </summary>
		/// <param name="BoardID">specifies the board to use to send the data out the GPIB</param>
		/// <param name="address">the talker to use to send data to</param>
		/// <param name="buffer">the bytes to send</param>
		/// <param name="count">the number of bytes to send from the buffer</param>
		/// <param name="eotmode">determines whether or not EOI should be sent with the last byte in buffer. 0 means do not send an EOI and 1 means send an EOI. With the ldCOM routine, EOI should always be sent because that is the standard mechanism for an instrument to signal the end of a command string.</param>
		public void Send (int BoardID, short address, String buffer, int count, int eotmode)
		{
			Gpib32Dll.Send (BoardID, address, buffer, count, eotmode);
		}

		/// <summary>
		/// Sync write to the bus (the board is acting as a GPIB controller)
		/// </summary>
		/// <param name="BoardID">specifies the interface with which the device is to address as a listener</param>
		/// <param name="buffer">a buffer with count bytes of data to send over the bus with ATN line asserted</param>
		/// <param name="count">the number of byte of commands to send</param>
		public void SendCmds (int BoardID, byte[] buffer, int count)
		{
			Gpib32Dll.SendCmds (BoardID, buffer, count);
		}

		/// <summary>
		/// Synchronously sends (ATN not asserted) data bytes out the GPIB
		/// </summary>
		/// <param name="BoardID">specifies the interface the bytes are to be sent from</param>
		/// <param name="buffer">a buffer with count bytes of data to send with ATN line not asserted</param>
		/// <param name="count">the number of bytes to send</param>
		/// <param name="eotmode">does not apply to send since it operates when ATN is not asserted</param>
		public void SendDataBytes (int BoardID, byte[] buffer, int count, int eotmode)
		{
			Gpib32Dll.SendDataBytes (BoardID, buffer, count, eotmode);
		}

		/// <summary>
		/// Synchronously sends (ATN not asserted) data bytes out the GPIB
		/// </summary>
		/// <param name="BoardID">specifies the interface the bytes are to be sent from</param>
		/// <param name="buffer">a buffer with count bytes of data to send with ATN line not asserted</param>
		/// <param name="count">the number of bytes to send</param>
		/// <param name="eotmode">does not apply to send since it operates when ATN is not asserted</param>
		public void SendDataBytes (int BoardID, String buffer, int count, int eotmode)
		{
			Gpib32Dll.SendDataBytes (BoardID, buffer, count, eotmode);
		}

		/// <summary>
		/// Sends the contents of buffer (count bytes) to all listeners specified in addrlist. The primary and secondary addressing of all listeners that are to receive the contents of the buffer must be in the addrlist (see Section 3, Multiply-Addressed GPIB Communications)
		/// </summary>
		/// <param name="BoardID">the o use to send out the bytes</param>
		/// <param name="addrlist">identifies the list of GPIB devices to which the message is to be sent.</param>
		/// <param name="buffer">the bytes to be sent</param>
		/// <param name="count">the number of bytes to send</param>
		/// <param name="eotmode">Determines whether or not EOI should be sent with the last byte in buffer. 0 means do not send an EOI and 1 means send an EOI. With the ldCOM routine, EOI should always be sent because that is the standard mechanism for an instrument to signal the end of a command string.</param>
		public void SendList (int BoardID, short[] addrlist, byte[] buffer, int count, int eotmode)
		{
			Gpib32Dll.SendList (BoardID, addrlist, buffer, count, eotmode);
		}

		/// <summary>
		/// Sends the contents of buffer (count bytes) to all listeners specified in addrlist. The primary and secondary addressing of all listeners that are to receive the contents of the buffer must be in the addrlist (see Section 3, Multiply-Addressed GPIB Communications)
		/// </summary>
		/// <param name="BoardID">the o use to send out the bytes</param>
		/// <param name="buffer">the bytes to be sent</param>
		/// <param name="count">the number of bytes to send</param>
		/// <param name="eotmode">Determines whether or not EOI should be sent with the last byte in buffer. 0 means do not send an EOI and 1 means send an EOI. With the ldCOM routine, EOI should always be sent because that is the standard mechanism for an instrument to signal the end of a command string.</param>
		/// <param name="addrlist">identifies the list of GPIB devices to which the message is to be sent.</param>
		public void SendList (int BoardID, short[] addrlist, String buffer, int count, int eotmode)
		{
			Gpib32Dll.SendList (BoardID, addrlist, buffer, count, eotmode);
		}

		/// <summary>
		/// This simply places the bus in ATN and then asserts the IFC line for at least 100 microseconds, and then returns the bus to Idle
		/// </summary>
		/// <param name="boardID">specifies the interface to pulse IFC</param>
		public void SendIFC (int boardID)
		{
			Gpib32Dll.SendIFC (boardID);
		}

		/// <summary>
		/// Sends LLO to all devices currently addressed as listeners on the bus. If no devices are currently addressed, the command is ignored.
		/// </summary>
		/// <param name="BoardID">specifies the device descriptor returned for the device by a prior call to ibdev</param>
		public void SendLLO (int BoardID)
		{
			Gpib32Dll.SendLLO (BoardID);
		}

		/// <summary>
		/// Affects the devices in the order that they are listed in addrlist and not in the order they were placed in the original list. This ordering is a sequence of commands that the driver will send in a single atomic operation.
		/// </summary>
		/// <param name="BoardID">specifies the interface or device to effect</param>
		/// <param name="addrlist">the addresses to set up</param>
		public void SendSetup (int BoardID, short[] addrlist)
		{
			Gpib32Dll.SendSetup (BoardID, addrlist);
		}

		/// <summary>
		/// Puts devices in the specified list in a remote state with local lockout by performing the IBSRE and the IBSRL calls
		/// </summary>
		/// <param name="BoardID">specifies the board to use to issue IBSRE and IBSRL</param>
		/// <param name="addrlist">the devices to effect with the IBSRE and IBSRL calls</param>
		public void SetRWLS (int BoardID, short[] addrlist)
		{
			Gpib32Dll.SetRWLS (BoardID, addrlist);
		}

		/// <summary>
		/// Determines if any device on the specified can currently report an active status byte -- usually indicates whether or not a device needs service
		/// </summary>
		/// <param name="BoardID">specifies the interface to query</param>
		/// <param name="result">contains the result of the query, which indicates whether or not the SRQ signal is asserted on the bus</param>
		public void TestSRQ (int BoardID, out short result)
		{
			Gpib32Dll.TestSRQ (BoardID, out result);
		}

		/// <summary>
		/// Verifies that the list of devices contained in addrlist are responding on the GPIB bus. The specified board must be the controller for the routine to perform its function properly
		/// </summary>
		/// <param name="BoardID">board must be the controller for the routine to perform its function properly</param>
		/// <param name="addrlist">The list of devices to test</param>
		/// <param name="resultlist">The results that are returned</param>
		public void TestSys (int BoardID, short[] addrlist, short[] resultlist)
		{
			Gpib32Dll.TestSys (BoardID, addrlist, resultlist);
		}

		/// <summary>
		/// Addresses the interface as a talker and the specified device as a listener. Then sends the Group Execute Trigger (GET) command and unaddresses the device
		/// </summary>
		/// <param name="BoardID">specifies the interface to use to send the GET command</param>
		/// <param name="address">specifies the device that is to receive the Group Execute Trigger (GET) command</param>
		public void Trigger (int BoardID, short address)
		{
			Gpib32Dll.Trigger (BoardID, address);
		}

		/// <summary>
		/// Addresses the interface as a talker and then addresses the list of devices as listeners. Then sends the Group Execute Trigger (GET) command and unaddresses all the devices
		/// </summary>
		/// <param name="BoardID">specifies the interface to use to send the GET command</param>
		/// <param name="addrlist">specifies the list of devices that is to receive the Group Execute Trigger (GET) command</param>
		public void TriggerList (int BoardID, short[] addrlist)
		{
			Gpib32Dll.TriggerList (BoardID, addrlist);
		}

		/// <summary>
		/// Allows you to poll a board or device to see if SRQI is TRUE
		/// </summary>
		/// <param name="BoardID">specifies the board or device instance to effect</param>
		/// <param name="result">the result of the wait for SRQ operation -- 0 the GPIB SRQ signal is TRUE, TIMO the read timed out, or it may contain the device id from the SRQ line</param>
		public void WaitSRQ (int BoardID, out short result)
		{
			Gpib32Dll.WaitSRQ (BoardID, out result);
		}
		#endregion

		#region Thread-specific calls
		// These functions are alphabetical
		// These will test the global error status (perform a thread-specific function and return the
		//   appropriate thread-specific error state)

		/// <summary>
		/// Returns the GPIB count from the error status of the most recent board or device operation on the current thread.
		/// For safety, the duration between the call resulting in the error and this call should be minimized.
		/// </summary>
		/// <returns>the global ibcnt</returns>
		public int ThreadIbcnt ()
		{
			// Values are per thread, so this must be called on the thread that made the operation.
			return (Gpib32Dll.ThreadIbcnt ());
		}

		/// <summary>
		/// Returns the GPIB ibcntl from the error status of the most recent board or device operation on the current thread.
		/// For safety, the duration between the call resulting in the error and this call should be minimized.
		/// </summary>
		/// <returns>the global ibcntl</returns>
		public int ThreadIbcntl ()
		{
			return (Gpib32Dll.ThreadIbcntl ());
		}

		/// <summary>
		/// Returns the GPIB iberr from the error status of the most recent board or device operation on the current thread.
		/// For safety, the duration between the call resulting in the error and this call should be minimized.
		/// </summary>
		/// <returns>the global iberr</returns>
		public int ThreadIberr ()
		{
			return (Gpib32Dll.ThreadIberr ());
		}

		/// <summary>
		/// Returns the GPIB ibsta from the error status of the most recent board or device operation on the current thread
		/// For safety, the duration between the call resulting in the error and this call should be minimized.
		/// </summary>
		/// <returns>the global ibsta</returns>
		public int ThreadIbsta ()
		{
			return (Gpib32Dll.ThreadIbsta ());
		}
		#endregion

		#region Global Status/Error/Count
		/// <summary>
		/// Returns the global ibsta
		/// </summary>
		/// <value>the global ibsta</value>
		public int ibsta
		{
			get
			{
				// Each getter registers first, so the global value can be read even if
				// registration was undone.
				this.RegisterGlobals ();
				return (Gpib32Dll.GetGlobalStatus ());
			}
		}
		/// <summary>
		/// Returns the global iberr
		/// </summary>
		/// <value>the global iberr</value>
		public int iberr
		{
			get
			{
				this.RegisterGlobals ();
				return (Gpib32Dll.GetGlobalError ());
			}
		}
		/// <summary>
		/// Returns the global ibcnt
		/// </summary>
		/// <value>the global ibcnt</value>
		public int ibcnt
		{
			get
			{
				this.RegisterGlobals ();
				return (Gpib32Dll.GetGlobalCount ());
			}
		}
		/// <summary>
		/// Returns the global ibcntl
		/// </summary>
		/// <value>the global ibcntl</value>
		public int ibcntl
		{
			get
			{
				this.RegisterGlobals ();
				// ibcntl reads the same global count as ibcnt; both properties return the value
				// from GetGlobalCount.
				return (Gpib32Dll.GetGlobalCount ());
			}
		}

		/// <summary>
		/// This routine causes the global variables to be properly set for this thread.
		/// It causes each thread to get its own idea of what ibcnt, iberr, ibsta, and ibcntl are
		/// </summary>
		private void RegisterGlobals ()
		{
			// The flag is per instance, not per thread, so a second thread using the same instance
			// is not registered by this check.
			if (!this._globalsRegistered)
			{
				Gpib32Dll.RegisterToGetGlobals ();
				this._globalsRegistered = true;
			}
		} // END of RegisterGlobals

		/// <summary>
		/// This routine causes the global variables to be a "properly" registered to get values for this thread
		/// It is supposed to prevent an access violation if idGpibLogicalUnit is performed after the thread reading ibstaglobal, etc. is closed.
		/// </summary>
		private void UnRegisterGlobals ()
		{
			// Unregistering clears the flag, so the next property read registers again.
			if (this._globalsRegistered)
			{
				Gpib32Dll.UnRegisterToGetGlobals ();
				this._globalsRegistered = false;
			}
		} // END of UnRegisterGlobals

		/// <summary>
		/// Receives the driver notification and forwards it, with the stored reference data, to the user's callback
		/// </summary>
		/// <param name="ud"></param>
		/// <param name="callbackIbsta"></param>
		/// <param name="callbackIberr"></param>
		/// <param name="callbackIbcntl"></param>
		/// <param name="refData"></param>
		/// <returns></returns>
		private int InternalLangIntNotifyCallback (int ud, int callbackIbsta, int callbackIberr, int callbackIbcntl, IntPtr refData)
		{
			// The reference data is copied inside the lock, but the user callback is invoked
			// outside it so a callback that calls ibnotify again does not block on this lock.
			Object objRefData;
			lock (this)
			// allow multithreaded access for single instance of LangInt
			{
				objRefData = this._dataPassedToNotify;
			}
			// If no ibnotify has set a callback, this field is null and Invoke throws; the return
			// value goes back to the driver unchanged.
			return (this._currentNotifyCallback.Invoke (ud, callbackIbsta, callbackIberr, callbackIbcntl, objRefData));
		}

		#endregion
	} // END of LangInt
} // END of NationalInstruments.BRAROLIN
