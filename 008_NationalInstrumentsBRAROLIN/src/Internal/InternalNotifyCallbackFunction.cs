using System;

namespace NationalInstruments.BRAROLIN.Internal
{
	/// <summary>
	/// Callback signature handed to the native driver for event notification.
	/// </summary>
	internal delegate int InternalNotifyCallbackFunction
	(
		int ud,
		int callback_ibsta,
		int callback_iberr,
		int callback_ibcntl,
		IntPtr RefData
		);
}
