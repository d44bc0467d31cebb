namespace EltaTixServer {
    using EltaTix;

    /// <summary>
    /// The log service as IALog calls it: the SOAP proxy (DrameVo.EltaTixServer) implements it on the
    /// client side, the service itself on the server side.
    /// </summary>
    public interface IEltaTixService {
        string Url { get; set; }
        string WhoAreYou();
        void SendToLog(LogEvent _e);
        LogEvent[] LastAsEvents(int n);
        LogEvent GetEntry(int n);
    }
}
