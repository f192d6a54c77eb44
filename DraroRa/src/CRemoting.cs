using System;
using System.Collections;
using System.Net.Sockets;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Runtime.Serialization.Formatters;

namespace DraroRa
{
    /// <summary>
    /// The object each listener publishes: a request is a message type as a number and its
    /// parameters; the answer is whatever the listener's handler returns.
    /// </summary>
    public sealed class CRemoteEndpoint : MarshalByRefObject
    {
        internal Func<int, object, object> Handler;

        public object Send(int intType, object objParams) => Handler(intType, objParams);

        // Lives as long as its listener, not for the remoting lease's few minutes.
        public override object InitializeLifetimeService() => null;
    }

    /// <summary>
    /// The wire between hub, service and bots: .NET Remoting over TCP on 127.0.0.1. The hub listens
    /// on 12650, the service on 12651, a bot on 12655 or the port of its own the hub gives it; each
    /// listener's object is named by its port too, so bots of one process keep apart.
    /// </summary>
    internal static class CRemoting
    {
        internal const int HubPort = 12650;
        internal const int ServicePort = 12651;
        internal const int BotPort = 12655;
        internal const string HubUri = "FoxHub";
        internal const string ServiceUri = "FoxService";
        internal const string BotUri = "FoxBot";

        private static readonly object mobjLock = new object();
        private static bool mblnClientChannel;

        internal static string Version => typeof(CRemoting).Assembly.GetName().Version.ToString();

        /// <summary>Publishes a handler as tcp://127.0.0.1:intPort/strUri until the returned object is disposed.</summary>
        internal static IDisposable Listen(int intPort, string strUri, Func<int, object, object> fnHandler)
        {
            var objEndpoint = new CRemoteEndpoint { Handler = fnHandler };
            var objServer = new BinaryServerFormatterSinkProvider { TypeFilterLevel = TypeFilterLevel.Full };
            IDictionary dicProps = new Hashtable { ["name"] = strUri + "_" + intPort, ["port"] = intPort, ["bindTo"] = "127.0.0.1" };
            var objChannel = new TcpChannel(dicProps, new BinaryClientFormatterSinkProvider(), objServer);
            ChannelServices.RegisterChannel(objChannel, false);
            RemotingServices.Marshal(objEndpoint, strUri + intPort);
            return new CListening(objChannel, objEndpoint);
        }

        private sealed class CListening : IDisposable
        {
            private IChannel mobjChannel;
            private CRemoteEndpoint mobjEndpoint;

            internal CListening(IChannel objChannel, CRemoteEndpoint objEndpoint)
            {
                mobjChannel = objChannel;
                mobjEndpoint = objEndpoint;
            }

            public void Dispose()
            {
                if (mobjEndpoint != null) RemotingServices.Disconnect(mobjEndpoint);
                if (mobjChannel != null) ChannelServices.UnregisterChannel(mobjChannel);
                mobjChannel = null;
                mobjEndpoint = null;
            }
        }

        /// <summary>This machine's name (or localhost) means 127.0.0.1.</summary>
        internal static string Address(string strHost)
        {
            if (string.IsNullOrEmpty(strHost) || strHost == "." ||
                string.Equals(strHost, "localhost", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(strHost, Environment.MachineName, StringComparison.OrdinalIgnoreCase))
                return "127.0.0.1";
            return strHost;
        }

        /// <summary>Sends one request and returns the answer; throws when nothing answers.</summary>
        internal static object Send(string strHost, int intPort, string strUri, int intType, object objParams)
        {
            lock (mobjLock)
            {
                if (!mblnClientChannel)
                {
                    ChannelServices.RegisterChannel(new TcpClientChannel("FoxClient", new BinaryClientFormatterSinkProvider()), false);
                    mblnClientChannel = true;
                }
            }
            var objEndpoint = (CRemoteEndpoint)Activator.GetObject(typeof(CRemoteEndpoint), "tcp://" + Address(strHost) + ":" + intPort + "/" + strUri + intPort);
            return objEndpoint.Send(intType, objParams);
        }

        /// <summary>True when something accepts connections on the port.</summary>
        internal static bool IsListening(string strHost, int intPort)
        {
            try
            {
                using (var objClient = new TcpClient())
                {
                    objClient.Connect(Address(strHost), intPort);
                    return true;
                }
            }
            catch (SocketException)
            {
                return false;
            }
        }
    }
}
