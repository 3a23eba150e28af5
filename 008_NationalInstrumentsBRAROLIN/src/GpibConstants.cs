namespace NationalInstruments.BRAROLIN
{
	/// <summary>
	/// This class provides a portable way to allow .NET apps to call the ibdev equivalents that need iplug addresses
	/// (addr4882_t)
	/// Also provides equates to the constants to allow use of syntax like .NET apps would expect.
	/// </summary>
	public class GpibConstants
	{
		/// <summary>
		/// A version of the MAKE_PAD routine.
		/// Creates an "iplug address" (addr4882_t) from a primary and a secondary address.
		/// </summary>
		/// <param name="pad">a primary GPIB address</param>
		/// <param name="sad">a secondary GPIB address</param>
		/// <returns>the iplug address</returns>
		public short MakeAddr (byte pad, byte sad)
		{
			// Primary address goes in the low byte and secondary in the high byte; pad 5 with sad
			// 0x60 gives 0x6005.
			return ((short)((pad & 0xff) | (sad << 8)));
		}

		/// <summary>
		/// Gets the primary address from a iplug address
		/// </summary>
		/// <param name="val">iplug address</param>
		/// <returns>pad</returns>
		public short GetPAD (short val)
		{
			// The primary address is the low byte.
			return ((short)(val & 0xff));
		}

		/// <summary>
		/// Gets the secondary address from a iplug address
		/// </summary>
		/// <param name="val">iplug address</param>
		/// <returns>sad</returns>
		public short GetSAD (short val)
		{
			// The secondary address is the high byte; 0x6005 gives 0x60.
			return ((short)((val >> 8) & 0xff));
		}

		public int UNL = (0x3F);
		public int UNT = (0x5F);
		public int GTL = (0x1);
		public int SDC = (0x4);
		public int PPC = (0x5);
		public int GET = (0x8);
		public int TCT = (0x9);
		public int LLO = (0x11);
		public int DCL = (0x14);
		public int PPU = (0x15);
		public int SPE = (0x18);
		public int SPD = (0x19);
		public int PPE = (0x60);
		public int PPD = (0x70);
		/// <summary>
		/// The status bits are combined into one ibsta value; testing means checking (status and
		/// mask) against zero, for example status 0x8100 has ERR and CMPL set.
		/// </summary>
		public int ERR = (1 << 15);
		public int TIMO = (1 << 14);
		public int END = (1 << 13);
		public int SRQI = (1 << 12);
		public int RQS = (1 << 11);
		public int CMPL = (1 << 8);
		public int LOK = (1 << 7);
		public int REM = (1 << 6);
		public int CIC = (1 << 5);
		public int ATN = (1 << 4);
		public int TACS = (1 << 3);
		public int LACS = (1 << 2);
		public int DTAS = (1 << 1);
		public int DCAS = (1 << 0);
		/// <summary>
		/// Error codes are plain values read from iberr, not bits, so compare them with equality.
		/// </summary>
		public int EDVR = (0);
		public int ECIC = (1);
		public int ENOL = (2);
		public int EADR = (3);
		public int EARG = (4);
		public int ESAC = (5);
		public int EABO = (6);
		public int ENEB = (7);
		public int EDMA = (8);
		public int EOIP = (10);
		public int ECAP = (11);
		public int EFSO = (12);
		public int EBUS = (14);
		public int ESTB = (15);
		public int ESRQ = (16);
		public int ETAB = (20);
		public int ELCK = (21);
		public int EARM = (22);
		public int EHDL = (23);
		public int EWIP = (26);
		public int ERST = (27);
		/// <summary>
		/// WCFG and ECFG share the value 24.
		/// </summary>
		public int WCFG = (24);
		public int ECFG = (24);
		public int BIN = (1 << 12);
		public int XEOS = (1 << 11);
		public int REOS = (1 << 10);
		/// <summary>
		/// Timeout codes run 0 to 17 in order.
		/// </summary>
		public int TNONE = (0);
		public int T10us = (1);
		public int T30us = (2);
		public int T100us = (3);
		public int T300us = (4);
		public int T1ms = (5);
		public int T3ms = (6);
		public int T10ms = (7);
		public int T30ms = (8);
		public int T100ms = (9);
		public int T300ms = (10);
		public int T1s = (11);
		public int T3s = (12);
		public int T10s = (13);
		public int T30s = (14);
		public int T100s = (15);
		public int T300s = (16);
		public int T1000s = (17);
		public int NO_SAD = (0);
		public int ALL_SAD = (-1);
		public int IbcPAD = 0x0001;
		public int IbcSAD = 0x0002;
		public int IbcTMO = 0x0003;
		public int IbcEOT = 0x0004;
		public int IbcPPC = 0x0005;
		public int IbcREADDR = 0x0006;
		public int IbcAUTOPOLL = 0x0007;
		public int IbcCICPROT = 0x0008;
		public int IbcIRQ = 0x0009;
		public int IbcSC = 0x000A;
		public int IbcSRE = 0x000B;
		public int IbcEOSrd = 0x000C;
		public int IbcEOSwrt = 0x000D;
		public int IbcEOScmp = 0x000E;
		public int IbcEOSchar = 0x000F;
		public int IbcPP2 = 0x0010;
		public int IbcTIMING = 0x0011;
		public int IbcDMA = 0x0012;
		public int IbcReadAdjust = 0x0013;
		public int IbcWriteAdjust = 0x0014;
		public int IbcSendLLO = 0x0017;
		public int IbcSPollTime = 0x0018;
		public int IbcPPollTime = 0x0019;
		public int IbcEndBitIsNormal = 0x001A;
		public int IbcUnAddr = 0x001B;
		public int IbcSignalNumber = 0x001C;
		public int IbcBlockIfLocked = 0x001D;
		// Reserved 0x001E
		public int IbcHSCableLength = 0x001F;
		public int IbcIst = 0x0020;
		public int IbcRsv = 0x0021;
		public int IbcLON = 0x0022;
		// Reserved 0x00200-0x00206, 0x000207-0x000400, 0x400+
		public int IbaPAD = 0x0001;
		public int IbaSAD = 0x0002;
		public int IbaTMO = 0x0003;
		public int IbaEOT = 0x0004;
		public int IbaPPC = 0x0005;
		public int IbaREADDR = 0x0006;
		public int IbaAUTOPOLL = 0x0007;
		public int IbaCICPROT = 0x0008;
		public int IbaIRQ = 0x0009;
		public int IbaSC = 0x000A;
		public int IbaSRE = 0x000B;
		public int IbaEOSrd = 0x000C;
		public int IbaEOSwrt = 0x000D;
		public int IbaEOScmp = 0x000E;
		public int IbaEOSchar = 0x000F;
		public int IbaPP2 = 0x0010;
		public int IbaTIMING = 0x0011;
		public int IbaDMA = 0x0012;
		public int IbaReadAdjust = 0x0013;
		public int IbaWriteAdjust = 0x0014;
		public int IbaSendLLO = 0x0017;
		public int IbaSPollTime = 0x0018;
		public int IbaPPollTime = 0x0019;
		public int IbaEndBitIsNormal = 0x001A;
		public int IbaUnAddr = 0x001B;
		public int IbaSignalNumber = 0x001C;
		public int IbaBlockIfLocked = 0x001D;
		// Reserved 0x001E
		public int IbaHSCableLength = 0x001F;
		public int IbaIst = 0x0020;
		public int IbaRsv = 0x0021;
		public int IbaLON = 0x0022;
		public int IbaBNA = 0x200;
		public int NULLend = (0);
		public int NLend = (1);
		public int DABend = (2);
		/// <summary>
		/// STOPend is a bit above the low codes, so it can be combined with an end-of-string byte.
		/// </summary>
		public int STOPend = (1 << 8);
		/// <summary>
		/// -1 marks the end of an address list.
		/// </summary>
		public short NOADDR = (-1);
		public int ValidEOI = (1 << 7);
		public int ValidATN = (1 << 6);
		public int ValidSRQ = (1 << 5);
		public int ValidREN = (1 << 4);
		public int ValidIFC = (1 << 3);
		public int ValidNRFD = (1 << 2);
		public int ValidNDAC = (1 << 1);
		public int ValidDAV = (1 << 0);
		/// <summary>
		/// -32768 sets the sign bit of a 16-bit value, the same bit position as 1 &lt;&lt; 15 in
		/// the short line state.
		/// </summary>
		public int BusEOI = (-32768);
		public int BusATN = (1 << 14);
		public int BusSRQ = (1 << 13);
		public int BusREN = (1 << 12);
		public int BusIFC = (1 << 11);
		public int BusNRFD = (1 << 10);
		public int BusNDAC = (1 << 9);
		public int BusDAV = (1 << 8);
	} // END of GpibConstants class
} // END of NationalInstruments.BRAROLIN namespace
