/*
 * Integration tests that drive the wrapper against a real server process on the loopback
 * interface. A fixture starts the server once for the test class on a free port and stops it
 * afterwards. The tests run Initialize and Validate on the Accumail, StreetRite and Satori paths
 * and check the rewritten address, the result codes and the error log. Parallel runs are disabled
 * because one test changes the process-wide current directory.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AddressValidationClient.Tests
{
    /// <summary>Runs 001's AddressValidationServer.exe under Mono on 127.0.0.1 at a free port.</summary>
    public sealed class ServerFixture : IDisposable
    {
        /// <summary>
        /// The port is chosen once and shared by every test in the class.
        /// </summary>
        public readonly int Port;
        public readonly string Folder = AppDomain.CurrentDomain.BaseDirectory;
        private readonly Process _server;

        public ServerFixture()
        {
            // Listening on port 0 lets the operating system pick a free port. The port is read
            // back and the listener stopped, so the server can bind to it.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            Port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            _server = Process.Start(new ProcessStartInfo("mono", "AddressValidationServer.exe " + Port + " 127.0.0.1")
            {
                WorkingDirectory = Folder, UseShellExecute = false, RedirectStandardOutput = true
            });
            // Reading the first output line blocks until the server prints its listening line, so
            // no test connects before the server is ready. Any other first line fails the fixture.
            Assert.StartsWith("Address validation server listening on 127.0.0.1:" + Port, _server.StandardOutput.ReadLine());
        }

        public void Dispose()
        {
            // Waiting after the kill ensures the process has exited before the fixture is gone.
            _server.Kill();
            _server.WaitForExit();
        }
    }

    public class WrapperTests : IClassFixture<ServerFixture>
    {
        private readonly ServerFixture _server;

        public WrapperTests(ServerFixture server)
        {
            _server = server;
        }

        private AddressValidationWrapper Wrapper(int port)
        {
            // The channel name is fixed, so the first wrapper registers the channel and later
            // wrappers find it through GetChannel.
            return new AddressValidationWrapper { PortNumber = port, ChannelName = "tcpg2", RemoteMachineName = "127.0.0.1" };
        }

        private static void Put(AddressValidationWrapper w, string company, string line1, string line2, string city, string state, string zip)
        {
            // Address3 and Plus4 are reset on every call because Validate writes the server's
            // values back into them. Otherwise the plus-4 from one address would be sent with the
            // next.
            w.CompanyName = company; w.Address1 = line1; w.Address2 = line2; w.Address3 = "";
            w.City = city; w.State = state; w.ZipCode = zip; w.Plus4 = "";
        }

        [Fact]
        public void AccumailAndStreetRiteValidateThroughTheServer()
        {
            // Each pass gets a new wrapper. Validate prefers the Accumail proxy, so reusing the
            // first wrapper would keep validating through Accumail.
            foreach (bool accumail in new[] { true, false })
            {
                var w = Wrapper(_server.Port);
                w.AccumailGold = accumail;
                w.Standardize_Streets = true;
                w.Enable_DPV = true;
                w.Enable_RDI = true;
                Assert.True(w.Initialize(), w.ServerError);
                // Only the Accumail path reads expiration days, while StreetRite always reports 0.
                if (accumail) Assert.InRange(w.ExpirationDays, 1, 105); else Assert.Equal(0, w.ExpirationDays);

                Put(w, "Acme Supply", "100 north main street", "suite 5", "springfield", "il", "62701");
                Assert.True(w.Validate(), w.ServerError);
                Assert.Equal("ACME SUPPLY", w.CompanyName);
                Assert.Equal("100 N MAIN ST", w.Address1);
                Assert.Equal("STE 5", w.Address2);
                Assert.Equal("SPRINGFIELD", w.City);
                Assert.Equal("IL", w.State);
                Assert.Matches(@"^62701-\d{4}$", w.ZipCode);
                Assert.Equal("3MNT", w.Corrections);
                // The StreetRite branch never sets DPVCodes or RDI, so on a new wrapper they stay
                // null.
                Assert.Equal(accumail ? "Y" : null, w.DPVCodes);
                Assert.Equal(accumail ? "False" : null, w.RDI);

                Put(w, "", "742 Evergreen Terrace", "", "", "", "49007-1234");
                Assert.True(w.Validate(), w.ServerError);
                Assert.Equal("742 EVERGREEN TER", w.Address1);
                Assert.Equal("49007-1234", w.ZipCode);
                Assert.Equal("3M", w.Corrections);
                Assert.Equal(accumail ? "True" : null, w.RDI);

                // a street with no house number gets no plus-4, so the ZIP stands alone
                Put(w, "", "Main Street", "", "Springfield", "IL", "62701");
                Assert.True(w.Validate(), w.ServerError);
                Assert.Equal("62701", w.ZipCode);

                // Empty address lines produce a not-found result with ErrorCode set and no
                // ServerError. Validate returns that as false without logging.
                Put(w, "", "", "", "Springfield", "IL", "62701");
                Assert.False(w.Validate());
                Assert.Equal("6", w.ErrorCode);
                Assert.True(string.IsNullOrEmpty(w.ServerError));
            }
            // Checked once after both passes, in the server's working folder.
            Assert.True(File.Exists(Path.Combine(_server.Folder, "LastValidation.dat")));
        }

        [Fact]
        public void SatoriValidatesThroughTheServer()
        {
            var w = Wrapper(_server.Port);
            w.Satori = true;
            w.Enable_DPV = true;
            w.Enable_RDI = true;
            Assert.True(w.Initialize(), w.ServerError);
            Assert.InRange(w.ExpirationDays, 1, 105);
            Put(w, "", "9 Elm Street", "", "Dayton", "OH", "45402");
            Assert.True(w.Validate(), w.ServerError);
            Assert.Equal("9 ELM ST", w.Address1);
            Assert.Equal("63", w.ErrorCode);
            Assert.Equal("Suffix Changed", w.ErrorCodeMessage);
            Assert.Equal("AABB", w.FootNotes);
            // Only the Satori path reads ResidentialFlag back from the server.
            Assert.True(w.ResidentialFlag);
        }

        [DllImport("libc")]
        private static extern int symlink(string target, string linkPath);

        [Fact]
        public void ErrorLogWritesTheFailureWhenItsFolderExists()
        {
            // The current directory is process-wide, so it is saved here and restored in the
            // finally block.
            string before = Environment.CurrentDirectory;
            string dir = Path.Combine(Path.GetTempPath(), "avclient" + Guid.NewGuid().ToString("N"));
            // Builds the log folder nested under a new temp folder, plus a link named with
            // backslash separators that points to it. The temp folder is made current below, and
            // the log is read back through the forward-slash path.
            Directory.CreateDirectory(Path.Combine(dir, "C:/PRIVARIA Intl/ErrorLog/G2"));
            symlink(Path.Combine(dir, "C:/PRIVARIA Intl/ErrorLog/G2/"), Path.Combine(dir, "C:\\PRIVARIA Intl\\ErrorLog\\G2\\"));
            Environment.CurrentDirectory = dir;
            try
            {
                var unstarted = Wrapper(_server.Port);
                // Calling Validate before Initialize reaches the not-initialized throw, which is
                // logged under "Validate".
                Assert.False(unstarted.Validate());
                // Nothing is expected to listen on Port + 1, so Initialize fails and its message
                // goes to both ServerError and the log.
                var w = Wrapper(_server.Port + 1);
                Assert.False(w.Initialize());
                Assert.NotEmpty(w.ServerError);

                // Each entry holds Function, Module and Message lines joined by CRLF, which the
                // Contains checks rely on.
                string log = File.ReadAllText(Path.Combine(dir, "C:/PRIVARIA Intl/ErrorLog/G2/AddressClientLog.txt"));
                Assert.Contains("Function: Validate\r\nModule: AddressValidationWrapper\r\nMessage: AddressValidationWrapper has not been initialized.", log);
                Assert.Contains("Function: Initialize\r\nModule: AddressValidationWrapper\r\nMessage: " + w.ServerError, log);
            }
            finally
            {
                // The directory is restored before the temp folder is deleted, so the process is
                // not left in a removed directory.
                Environment.CurrentDirectory = before;
                Process.Start("rm", "-rf '" + dir + "'").WaitForExit();
            }
        }
    }
}
