using System;

namespace iMESCIO.PIO.Plugin
{
    /// <summary>
    /// The contract of a plug-in that 028's PluginManager finds by its PlugInPoint and runs:
    /// BeforeExecut at EntryPoint.Start (setting Cancel stops the run), AfterExecut at EntryPoint.End.
    /// </summary>
    public interface ICommonPlugin
    {
        string PlugInPoint { get; }
        object BeforeExecut(ref bool Cancel, object[] Parameters);
        object AfterExecut(object[] Parameters);
    }
}
