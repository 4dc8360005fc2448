/*
 * Connects an asynchronous socket client to HOST:PORT and logs each of its connection, error and
 * data events. It sends one CRLF-terminated line, by default "hello", and disconnects after a
 * one-second wait for replies.
 */
using System;
using System.Threading;
using LANNONOR.AsyncSocketClient;

namespace Example
{
    static partial class Program
    {
        /// <summary>client HOST:PORT [LINE]: connects, sends LINE, prints what comes back, disconnects</summary>
        static void Cmd_client(string[] a)
        {
            using (var client = new Client())
            {
                client.OnConnectOrDisconnect += () => Console.WriteLine("event OnConnectOrDisconnect Connected=" + client.Connected);
                client.OnErrorDisconnect += () => Console.WriteLine("event OnErrorDisconnect");
                client.OnSendError += m => Console.WriteLine("event OnSendError " + m);
                // Trailing CR and LF are trimmed, so each received chunk prints on one line inside
                // quotes.
                client.DataReceived += d => Console.WriteLine("event DataReceived \"" + d.TrimEnd('\r', '\n') + "\"");
                bool ok = client.Connect(a[0]);
                Console.WriteLine("Connect={0} Host={1} IPAddress={2} ConnectErrorMessage={3}", ok, client.Host, client.IPAddress, client.ConnectErrorMessage);
                // Nothing is sent when Connect fails; the error is already in the line above.
                if (ok)
                {
                    client.Send((a.Length > 1 ? a[1] : "hello") + "\r\n");
                    Thread.Sleep(1000);
                    client.Disconnect();
                }
                // A short pause before disposal, so events raised by the disconnect can still
                // print.
                Thread.Sleep(300);
            }
        }
    }
}
