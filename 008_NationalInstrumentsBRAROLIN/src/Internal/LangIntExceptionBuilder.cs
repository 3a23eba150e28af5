/*
 * Wraps a caught missing-library or missing-entry-point exception in a new exception of the same
 * type, which carries a fixed driver message and keeps the original as its inner exception.
 */
using System;

namespace NationalInstruments.BRAROLIN.Internal
{
	internal sealed class LangIntExceptionBuilder
	{
		private static readonly string GpibNotFoundMessage = "The NI-488.2 Driver library cannot be found.  Either Gpib is not installed, or Gpib is improperly installed.";
		private static readonly string GpibOperationNotFoundMessage = "This operation is not available in the NI-488.2 Driver library currently installed on the system.";

		private LangIntExceptionBuilder ()
		{
			// not needed, just to keep from instantiating.
		}

		public static Exception GpibNotFound (DllNotFoundException inner)
		{
			// Returning the same exception type as the caught one lets existing handlers for that
			// type still match.
			return (new DllNotFoundException (GpibNotFoundMessage, inner));
		}

		public static Exception GpibOperationNotFound (EntryPointNotFoundException inner)
		{
			return (new EntryPointNotFoundException (GpibOperationNotFoundMessage, inner));
		}
	}
}
