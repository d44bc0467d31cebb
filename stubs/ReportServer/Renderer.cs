// Stand-in report server: renders a report as a plain document - one row per text box of the report
// (its value, with a hyperlink or drill-through action as a link back to this server) and then one row
// per parameter with the value it ran with - as HTML, as MHTML (the HTML as one base64 part) or as an
// Excel workbook (a BIFF8 Workbook stream with LABEL and HLINK records in an OLE2 compound file).
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Web;
using System.Xml;
using OpenMcdf;

namespace ReportServer
{
    internal class Renderer
    {
        internal static readonly string[] Formats = { "HTML4.0", "MHTML", "EXCEL" };

        readonly Report _report;
        readonly ParameterValue[] _used;
        readonly string _server;
        readonly List<string[]> _rows = new List<string[]>(); // text, link

        internal Renderer(Report report, ParameterValue[] used, string serverUrl)
        {
            _report = report;
            _used = used;
            _server = serverUrl;
            Dictionary<string, ValidValue> current = Report.Current(used);
            foreach (XmlNode t in report.Rdl.SelectNodes("//*[local-name()='Body']//*[local-name()='Textbox']"))
                _rows.Add(new[] { Report.Evaluate(Report.Text(t, "Value"), current), Link(Report.Child(t, "Action"), current) });
        }

        string Link(XmlNode action, Dictionary<string, ValidValue> current)
        {
            if (action == null) return null;
            string h = Report.Text(action, "Hyperlink");
            if (h != null) return Report.Evaluate(h, current);
            XmlNode d = Report.Child(action, "Drillthrough");
            if (d == null) return null;
            string target = Report.Evaluate(Report.Text(d, "ReportName"), current);
            if (!target.StartsWith("/"))
                target = _report.Path.Substring(0, _report.Path.LastIndexOf('/') + 1) + target;
            StringBuilder url = new StringBuilder(_server + "?" + target.Replace(' ', '+'));
            foreach (XmlNode p in Report.Children(Report.Child(d, "Parameters"), "Parameter"))
                url.Append("&" + p.Attributes["Name"].Value + "=" + HttpUtility.UrlEncode(Report.Evaluate(Report.Text(p, "Value"), current)));
            return url.Append("&rs:Command=Render").ToString();
        }

        internal string Html()
        {
            StringBuilder sb = new StringBuilder("<html><head><title>" + WebUtility.HtmlEncode(_report.Name) + "</title></head><body>\r\n<table>\r\n");
            foreach (string[] r in _rows)
                sb.Append("<tr><td>" + (r[1] == null ? WebUtility.HtmlEncode(r[0])
                    : "<a href=\"" + WebUtility.HtmlEncode(r[1]) + "\">" + WebUtility.HtmlEncode(r[0]) + "</a>") + "</td></tr>\r\n");
            sb.Append("</table>\r\n<table>\r\n");
            foreach (ParameterValue p in _used)
                sb.Append("<tr><td>" + WebUtility.HtmlEncode(p.Name) + "</td><td>" + WebUtility.HtmlEncode(p.Label) + "</td></tr>\r\n");
            return sb.Append("</table>\r\n</body></html>\r\n").ToString();
        }

        internal string Mhtml()
        {
            string boundary = "----=_NextPart_" + Guid.NewGuid().ToString("N");
            string body = Convert.ToBase64String(Encoding.UTF8.GetBytes(Html()), Base64FormattingOptions.InsertLineBreaks);
            return "MIME-Version: 1.0\r\nContent-Type: multipart/related; boundary=\"" + boundary + "\"; type=\"text/html\"\r\n\r\n"
                + "--" + boundary + "\r\nContent-Type: text/html; charset=\"utf-8\"\r\nContent-Transfer-Encoding: base64\r\n"
                + "Content-Location: " + _server + "?" + _report.Path.Replace(' ', '+') + "\r\n\r\n"
                + body + "\r\n\r\n--" + boundary + "--\r\n";
        }

        static readonly byte[] StdLink = new Guid("79EAC9D0-BAF9-11CE-8C82-00AA004BA90B").ToByteArray();
        static readonly byte[] UrlMoniker = new Guid("79EAC9E0-BAF9-11CE-8C82-00AA004BA90B").ToByteArray();

        internal byte[] Xls()
        {
            MemoryStream wb = new MemoryStream();
            BinaryWriter w = new BinaryWriter(wb);
            Bof(w, 0x0005);
            Record(w, 0x0042, BitConverter.GetBytes((ushort)1200)); // CODEPAGE: UTF-16
            Record(w, 0x008C, new byte[] { 1, 0, 1, 0 }); // COUNTRY
            long sheetPos = wb.Position + 4;
            string sheet = "Sheet1";
            byte[] bs = new byte[8 + sheet.Length * 2];
            bs[6] = (byte)sheet.Length;
            bs[7] = 1;
            Encoding.Unicode.GetBytes(sheet, 0, sheet.Length, bs, 8);
            Record(w, 0x0085, bs); // BOUNDSHEET, lbPlyPos filled in below
            Record(w, 0x000A, new byte[0]);
            long bof = wb.Position;
            long save = wb.Position;
            wb.Position = sheetPos;
            w.Write((uint)bof);
            wb.Position = save;

            Bof(w, 0x0010);
            int rows = _rows.Count + 1 + _used.Length;
            byte[] dim = new byte[14];
            BitConverter.GetBytes((uint)rows).CopyTo(dim, 4);
            BitConverter.GetBytes((ushort)2).CopyTo(dim, 10);
            Record(w, 0x0200, dim); // DIMENSIONS
            List<byte[]> links = new List<byte[]>();
            for (int i = 0; i < _rows.Count; i++)
            {
                Label(w, i, 0, _rows[i][0]);
                if (_rows[i][1] != null) links.Add(Hlink(i, 0, _rows[i][1]));
            }
            for (int i = 0; i < _used.Length; i++)
            {
                Label(w, _rows.Count + 1 + i, 0, _used[i].Name);
                Label(w, _rows.Count + 1 + i, 1, _used[i].Label);
            }
            foreach (byte[] l in links) Record(w, 0x01B8, l);
            Record(w, 0x000A, new byte[0]);
            w.Flush();

            MemoryStream file = new MemoryStream();
            using (RootStorage root = RootStorage.Create(file, OpenMcdf.Version.V3, StorageModeFlags.LeaveOpen))
            using (CfbStream s = root.CreateStream("Workbook"))
                wb.WriteTo(s);
            return file.ToArray();
        }

        static void Record(BinaryWriter w, int type, byte[] data)
        {
            w.Write((ushort)type);
            w.Write((ushort)data.Length);
            w.Write(data);
        }

        static void Bof(BinaryWriter w, int dt)
        {
            byte[] b = new byte[16];
            BitConverter.GetBytes((ushort)0x0600).CopyTo(b, 0);
            BitConverter.GetBytes((ushort)dt).CopyTo(b, 2);
            BitConverter.GetBytes((ushort)0x0DBB).CopyTo(b, 4);
            BitConverter.GetBytes((ushort)0x07CC).CopyTo(b, 6);
            BitConverter.GetBytes((uint)0x0006).CopyTo(b, 12);
            Record(w, 0x0809, b);
        }

        static void Label(BinaryWriter w, int row, int col, string text)
        {
            text = text ?? "";
            byte[] b = new byte[9 + text.Length * 2];
            BitConverter.GetBytes((ushort)row).CopyTo(b, 0);
            BitConverter.GetBytes((ushort)col).CopyTo(b, 2);
            BitConverter.GetBytes((ushort)15).CopyTo(b, 4);
            BitConverter.GetBytes((ushort)text.Length).CopyTo(b, 6);
            b[8] = 1;
            Encoding.Unicode.GetBytes(text, 0, text.Length, b, 9);
            Record(w, 0x0204, b);
        }

        /// <summary>An HLINK record of one cell holding an absolute URL moniker.</summary>
        static byte[] Hlink(int row, int col, string url)
        {
            MemoryStream m = new MemoryStream();
            BinaryWriter w = new BinaryWriter(m);
            w.Write((ushort)row); w.Write((ushort)row); w.Write((ushort)col); w.Write((ushort)col);
            w.Write(StdLink);
            w.Write((uint)2);
            w.Write((uint)0x03);
            w.Write(UrlMoniker);
            w.Write((uint)((url.Length + 1) * 2));
            w.Write(Encoding.Unicode.GetBytes(url + "\0"));
            w.Flush();
            return m.ToArray();
        }
    }
}
