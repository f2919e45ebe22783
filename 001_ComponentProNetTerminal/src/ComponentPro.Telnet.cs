/*
 * Builds a terminal shell for Telnet by pairing a shell core, made from the session and client,
 * with that client.
 */
using ComponentPro.Net;
using System.Net.Sockets;
using System.Threading;
using System.Timers;

namespace ComponentPro.Net.Terminal
{
    internal class TelnetTerminalShell : TerminalShell
    {
        internal TelnetTerminalShell(TerminalSession session, TelnetClient client)
            : base(new TelnetShellCore(session, client), client)
        {
            // Sets the shell's timeout to the client's timeout once the base constructor has run.
            base.Timeout = client.Timeout;
        }
    }
}
