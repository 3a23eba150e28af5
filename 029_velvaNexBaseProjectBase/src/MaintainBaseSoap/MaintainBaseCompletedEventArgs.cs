namespace velvaNex.Base.ProjectBase.MaintainBaseSoap
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// Event data of the MaintainBase SOAP proxy's asynchronous MaintainData call (the proxy
    /// itself is not in the code).
    /// </summary>
    public class MaintainDataCompletedEventArgs : AsyncCompletedEventArgs
    {
        public MaintainDataCompletedEventArgs(Exception exception, bool cancelled, object userState)
            : base(exception, cancelled, userState) { }
    }

    /// <summary>
    /// Event data of the MaintainBase SOAP proxy's asynchronous MintDeleteData call.
    /// </summary>
    public class MintDeleteDataCompletedEventArgs : AsyncCompletedEventArgs
    {
        public MintDeleteDataCompletedEventArgs(Exception exception, bool cancelled, object userState)
            : base(exception, cancelled, userState) { }
    }
}
