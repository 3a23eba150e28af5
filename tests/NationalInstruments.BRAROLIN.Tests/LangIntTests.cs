/*
 * Drives the LangInt GPIB calls against a simulated instrument. The calls cover opening devices by
 * primary address, writing and reading with status in the ibsta, ibcnt and iberr globals,
 * clearing, timeouts and going offline. They also cover an absent instrument and a call the driver
 * does not provide. Each test makes its own LangInt and disposes it.
 */
using System;
using NationalInstruments.BRAROLIN;
using Xunit;

// The driver's globals are process-wide: these tests run one after another.
[Collection("GPIB driver")]
public class LangIntTests : IDisposable
{
    private readonly LangInt Gpib = new LangInt();
    private readonly GpibConstants C = new GpibConstants();

    public void Dispose() => Gpib.Dispose();

    private int Open(int pad)
    {
        // ibdev arguments follow NI-488.2: board 0, the primary address, secondary address 0,
        // timeout setting 13, EOI on write, no EOS. A positive descriptor means the device opened.
        Gpib.ibdev(0, pad, 0, 13, 1, 0, out int ud);
        Assert.True(ud > 0);
        return ud;
    }

    [Fact]
    public void A_device_is_opened_written_and_read_with_status_and_counts()
    {
        int ud = Open(1);
        // An iplug address gives back its primary and secondary address.
        Assert.Equal(5, C.GetPAD(C.MakeAddr(5, 0x60)));
        Assert.Equal(0x60, C.GetSAD(C.MakeAddr(5, 0x60)));

        Gpib.ibwrt(ud, "*IDN?");
        Assert.Equal(5, Gpib.ibcnt);
        Assert.Equal(C.CMPL, Gpib.ibsta);

        // The reply is shorter than the 100-byte limit, so the read ends on END, and ibcnt equals
        // the reply's length.
        int status = Gpib.ibrd(ud, out string reply, 100);
        Assert.Equal("SIMULATED,GPIB-INSTRUMENT,0,1.0\n", reply);
        Assert.Equal(C.END | C.CMPL, status);
        Assert.Equal(reply.Length, Gpib.ibcnt);

        Gpib.ibwrt(ud, "VOLT 1.5");
        var part = new byte[4];
        // A 4-byte buffer takes only part of the reply, so END stays clear and the next read
        // returns the rest.
        Gpib.ibrd(ud, part);
        Assert.Equal("VOLT", System.Text.Encoding.ASCII.GetString(part));
        Assert.Equal(0, Gpib.ibsta & C.END);
        Gpib.ibrd(ud, out reply, 100);
        Assert.Equal(" 1.5", reply);
        Gpib.ibonl(ud, 0);
    }

    [Fact]
    public void Clear_timeout_and_offline()
    {
        int ud = Open(1);
        Gpib.ibwrt(ud, "MEAS?");
        Gpib.ibclr(ud);
        // ibclr discards the pending reply to MEAS?, so the following read times out.
        Assert.NotEqual(0, Gpib.ibrd(ud, new byte[16]) & C.TIMO);

        // ibtmo reports the previous timeout setting in iberr: 13, from Open.
        Gpib.ibtmo(ud, 11);
        Assert.Equal(13, Gpib.iberr);
        // 18 is outside the accepted range and is refused with EARG.
        Assert.NotEqual(0, Gpib.ibtmo(ud, 18) & C.ERR);
        Assert.Equal(C.EARG, Gpib.iberr);

        Assert.Equal(C.CMPL, Gpib.ibonl(ud, 0));
        // After ibonl 0 the descriptor is no longer valid, so a write fails with EDVR.
        Assert.NotEqual(0, Gpib.ibwrt(ud, "*IDN?") & C.ERR);
        Assert.Equal(C.EDVR, Gpib.iberr);
    }

    [Fact]
    public void No_instrument_gives_the_driver_error_and_a_missing_call_the_builders_exception()
    {
        // No instrument answers at address 5.
        int ud = Open(5);

        Assert.Equal(C.ERR | C.TIMO | C.CMPL, Gpib.ibrd(ud, out string reply, 10));
        Assert.Equal(C.EABO, Gpib.iberr);
        Assert.NotEqual(0, Gpib.ibwrt(ud, "*IDN?") & C.ERR);
        // A write then fails with ENOL, since no listener is present.
        Assert.Equal(C.ENOL, Gpib.iberr);

        // A call the driver library does not export raises EntryPointNotFoundException with this
        // message.
        var ex = Assert.Throws<EntryPointNotFoundException>(() => Gpib.ibtrg(ud));
        Assert.Contains("not available in the NI-488.2 Driver library", ex.Message);
        Gpib.ibonl(ud, 0);
    }
}
