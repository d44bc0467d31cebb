// Stand-in for the online card payment gateway, which can't be had: an HTTP listener on 127.0.0.1 that
// reads the posted form and answers in the gateway's reply format ("Name=Value" lines). A post that lacks
// a field its TxType needs is MALFORMED; any other post is declined (NOTAUTHED) unless Authorise was set
// by the caller, when it is authorised with a new transaction id, security key and auth number.
// Its account administration is a second address on the same listener: a vendor is registered by the
// caller with its admin password and merchant accounts, kept in memory; a posted Command is answered for a
// user of that vendor whose password matches (the vendor's admin user bears the vendor's name) and
// refused (INVALID) for anyone else.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using System.Web;

namespace CardGatewayHost
{
    public class CardGateway : IDisposable
    {
        private static readonly string[] CommonFields = { "VPSProtocol", "TxType", "Vendor", "VendorTxCode" };
        private static readonly Dictionary<string, string[]> FieldsByType = new Dictionary<string, string[]>
        {
            { "PAYMENT", new[] { "Amount", "Currency", "Description", "CardHolder", "CardNumber", "ExpiryDate", "CardType" } },
            { "DEFERRED", new[] { "Amount", "Currency", "Description", "CardHolder", "CardNumber", "ExpiryDate", "CardType" } },
            { "REFUND", new[] { "Amount", "Currency", "Description", "RelatedVPSTxId", "RelatedVendorTxCode", "RelatedSecurityKey", "RelatedTxAuthNo" } },
            { "REPEAT", new[] { "Amount", "Currency", "Description", "RelatedVPSTxId", "RelatedVendorTxCode", "RelatedSecurityKey", "RelatedTxAuthNo" } },
            { "REPEATDEFERRED", new[] { "Amount", "Currency", "Description", "RelatedVPSTxId", "RelatedVendorTxCode", "RelatedSecurityKey", "RelatedTxAuthNo" } },
            { "RELEASE", new[] { "VPSTxId", "SecurityKey", "TxAuthNo", "ReleaseAmount" } },
            { "VOID", new[] { "VPSTxId", "SecurityKey", "TxAuthNo" } },
            { "ABORT", new[] { "VPSTxId", "SecurityKey", "TxAuthNo" } },
        };

        private readonly HttpListener _listener = new HttpListener();
        private readonly List<NameValueCollection> _posts = new List<NameValueCollection>();
        private readonly Dictionary<string, Vendor> _vendors = new Dictionary<string, Vendor>(StringComparer.OrdinalIgnoreCase);
        private int _authNumber = 1000;

        /// <summary>A vendor's account: its users (name, password) and its merchant accounts.</summary>
        private class Vendor
        {
            public readonly Dictionary<string, string> Users = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            public readonly List<string> MerchantAccounts = new List<string>();
        }

        public CardGateway(int port)
        {
            Url = "http://127.0.0.1:" + port + "/gateway/";
            AdminUrl = "http://127.0.0.1:" + port + "/admin/";
            _listener.Prefixes.Add(Url);
            _listener.Prefixes.Add(AdminUrl);
        }

        /// <summary>Address to post to.</summary>
        public string Url { get; private set; }

        /// <summary>Address of the account administration.</summary>
        public string AdminUrl { get; private set; }

        /// <summary>Registers a vendor: its admin user (named as the vendor) and its merchant accounts.</summary>
        public void AddVendor(string name, string adminPassword, params string[] merchantAccounts)
        {
            Vendor vendor = new Vendor();
            vendor.Users[name] = adminPassword;
            vendor.MerchantAccounts.AddRange(merchantAccounts);
            lock (_vendors)
            {
                _vendors[name] = vendor;
            }
        }

        /// <summary>False (decline) until the caller sets it.</summary>
        public bool Authorise { get; set; }

        /// <summary>The forms posted so far.</summary>
        public List<NameValueCollection> Posts { get { return _posts; } }

        public void Start()
        {
            _listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        private void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = _listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                string body = new StreamReader(context.Request.InputStream, Encoding.ASCII).ReadToEnd();
                NameValueCollection form = HttpUtility.ParseQueryString(body);
                lock (_posts)
                {
                    _posts.Add(form);
                }
                bool admin = context.Request.Url.AbsolutePath.StartsWith("/admin/", StringComparison.OrdinalIgnoreCase);
                byte[] reply = Encoding.ASCII.GetBytes(admin ? AnswerAdmin(form) : Answer(form));
                context.Response.ContentType = "text/plain";
                context.Response.OutputStream.Write(reply, 0, reply.Length);
                context.Response.Close();
            }
        }

        /// <summary>The gateway's reply to a posted form.</summary>
        public string Answer(NameValueCollection form)
        {
            StringBuilder reply = new StringBuilder("VPSProtocol=2.22\r\n");
            string txType = form["TxType"] ?? string.Empty;
            List<string> required = new List<string>(CommonFields);
            string[] typeFields;
            if (!FieldsByType.TryGetValue(txType, out typeFields))
            {
                return reply.Append("Status=INVALID\r\nStatusDetail=3014 : The TxType field is invalid.\r\n").ToString();
            }
            required.AddRange(typeFields);
            foreach (string field in required)
            {
                if (string.IsNullOrEmpty(form[field]))
                {
                    return reply.Append("Status=MALFORMED\r\nStatusDetail=3000 : The " + field + " field is missing.\r\n").ToString();
                }
            }
            if (!Authorise)
            {
                return reply.Append("Status=NOTAUTHED\r\nStatusDetail=" + txType + " of " + form["VendorTxCode"] + " was declined by the bank.\r\n").ToString();
            }
            reply.Append("Status=OK\r\nStatusDetail=" + txType + " of " + form["VendorTxCode"] + " authorised.\r\n");
            reply.Append("VPSTxId={" + Guid.NewGuid().ToString().ToUpperInvariant() + "}\r\n");
            reply.Append("SecurityKey=" + Guid.NewGuid().ToString("N").Substring(0, 10).ToUpperInvariant() + "\r\n");
            reply.Append("TxAuthNo=" + Interlocked.Increment(ref _authNumber) + "\r\n");
            return reply.ToString();
        }

        /// <summary>The administration's reply to a posted Command: AddUser or GetMerchantAccounts.</summary>
        public string AnswerAdmin(NameValueCollection form)
        {
            foreach (string field in new[] { "Command", "Vendor", "AdminUser", "AdminPassword" })
            {
                if (string.IsNullOrEmpty(form[field]))
                {
                    return "Status=MALFORMED\r\nStatusDetail=The " + field + " field is missing.\r\n";
                }
            }
            lock (_vendors)
            {
                Vendor vendor;
                string password;
                if (!_vendors.TryGetValue(form["Vendor"], out vendor) || !vendor.Users.TryGetValue(form["AdminUser"], out password) || password != form["AdminPassword"])
                {
                    return "Status=INVALID\r\nStatusDetail=Authentication failed: the user name or password is not valid for vendor " + form["Vendor"] + ".\r\n";
                }
                switch (form["Command"])
                {
                    case "GetMerchantAccounts":
                        return "Status=OK\r\nStatusDetail=\r\nMerchantAccounts=" + string.Join(",", vendor.MerchantAccounts.ToArray()) + "\r\n";
                    case "AddUser":
                        if (string.IsNullOrEmpty(form["UserName"]) || string.IsNullOrEmpty(form["Password"]))
                        {
                            return "Status=MALFORMED\r\nStatusDetail=The UserName and Password fields are needed.\r\n";
                        }
                        if (vendor.Users.ContainsKey(form["UserName"]))
                        {
                            return "Status=INVALID\r\nStatusDetail=The user " + form["UserName"] + " already exists.\r\n";
                        }
                        vendor.Users[form["UserName"]] = form["Password"];
                        return "Status=OK\r\nStatusDetail=User " + form["UserName"] + " added.\r\n";
                    default:
                        return "Status=INVALID\r\nStatusDetail=The Command " + form["Command"] + " is not known.\r\n";
                }
            }
        }

        public void Dispose()
        {
            _listener.Close();
        }

        /// <summary>Runs the gateway until Enter: CardGatewayHost.exe [port] [authorise|decline] [vendor:adminpassword:account1,account2 ...].</summary>
        public static void Main(string[] args)
        {
            using (CardGateway gateway = new CardGateway(args.Length > 0 ? int.Parse(args[0]) : 8089))
            {
                gateway.Authorise = args.Length > 1 && args[1] == "authorise";
                for (int i = 2; i < args.Length; i++)
                {
                    string[] vendor = args[i].Split(':');
                    gateway.AddVendor(vendor[0], vendor[1], vendor.Length > 2 ? vendor[2].Split(',') : new string[0]);
                }
                gateway.Start();
                Console.WriteLine("Card gateway stand-in on " + gateway.Url + (gateway.Authorise ? " (authorising)" : " (declining)") + ", administration on " + gateway.AdminUrl);
                Console.ReadLine();
            }
        }
    }
}
