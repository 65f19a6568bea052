// Stand-in for the download repository web server of 010_SetupWizard (repository list, archives,
// sign-in and registration): a loopback HTTP server that serves the files of the folder it is
// given, signs in the accounts of accounts.txt and refuses every registration (a licence check).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Web;

namespace RepoServer {
    public class RepoServer {
        private readonly string folder;
        private readonly Dictionary<string, string> accounts;
        private readonly HttpListener listener = new HttpListener();

        public RepoServer(string folder, string accountsPath) {
            this.folder = Path.GetFullPath(folder);
            accounts = File.ReadAllLines(accountsPath).Where(l => l.Contains(':') && !l.StartsWith("#"))
                .ToDictionary(l => l.Substring(0, l.IndexOf(':')), l => l.Substring(l.IndexOf(':') + 1));
        }

        /// <summary>Listens on 127.0.0.1:port (0: a free port) and returns the port.</summary>
        public int Start(int port) {
            if(port == 0) {
                TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            listener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", port));
            listener.Start();
            new Thread(() => {
                while(listener.IsListening) {
                    HttpListenerContext context;
                    try { context = listener.GetContext(); } catch(Exception) { return; }
                    try { Answer(context); } catch(Exception) { }
                    context.Response.Close();
                }
            }) { IsBackground = true }.Start();
            return port;
        }

        public void Stop() {
            listener.Close();
        }

        private void Answer(HttpListenerContext context) {
            string name = Uri.UnescapeDataString(context.Request.Url.AbsolutePath.TrimStart('/'));
            string reply = null;
            switch(name) {
                case "login":
                    // Form fields user and password, as the wizard posts them.
                    string body = new StreamReader(context.Request.InputStream).ReadToEnd();
                    var form = HttpUtility.ParseQueryString(body);
                    string password;
                    reply = form["user"] != null && accounts.TryGetValue(form["user"], out password) && password == form["password"] ? "OK" : "REFUSED";
                    break;
                case "registration":
                    reply = "REFUSED";
                    break;
            }
            Console.WriteLine("{0} /{1} {2}", context.Request.HttpMethod, name, reply ?? "");
            byte[] data;
            if(reply != null) {
                data = Encoding.UTF8.GetBytes(reply);
            } else {
                string file = Path.GetFullPath(Path.Combine(folder, name));
                if(!file.StartsWith(folder) || !File.Exists(file)) {
                    context.Response.StatusCode = 404;
                    return;
                }
                data = File.ReadAllBytes(file);
            }
            context.Response.ContentLength64 = data.Length;
            context.Response.OutputStream.Write(data, 0, data.Length);
        }

        static void Main(string[] args) {
            if(args.Length == 0) {
                Console.WriteLine("RepoServer <folder> [port]: serves <folder>/RepositoryList.xml and the archives beside it");
                return;
            }
            int port = new RepoServer(args[0], Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "accounts.txt")).Start(args.Length > 1 ? int.Parse(args[1]) : 0);
            Console.WriteLine("Repository stand-in on http://127.0.0.1:{0}/RepositoryList.xml (Ctrl+C stops it)", port);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
