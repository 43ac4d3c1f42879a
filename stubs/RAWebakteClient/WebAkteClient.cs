// Stand-in for RAWebakteClient (the WebAkte web client of the vendor's server, not to be had here).
// Sync posts the request XML and the files to upload to the configured server as multipart form
// data and keeps the server's answer in Response; with no server set it fails.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;

namespace RAWebakteClient
{
    public class WebAkteClient
    {
        public int KanzleiID { get; set; }
        public string Login { get; set; } = string.Empty;
        public string PWD { get; set; } = string.Empty;
        public string Server { get; set; } = string.Empty;
        public bool SSL { get; set; } = true;
        public string Url { get; set; } = string.Empty;
        public string Request { get; set; } = string.Empty;
        public string Response { get; private set; } = string.Empty;
        public List<File> FileUploads { get; } = new List<File>();

        /// <summary>The address: Url as given when it is absolute, else Url below Server.</summary>
        public string Address
        {
            get
            {
                if (Uri.IsWellFormedUriString(Url, UriKind.Absolute)) return Url;
                if (string.IsNullOrEmpty(Server)) return null;
                return (SSL ? "https://" : "http://") + Server.TrimEnd('/') + "/" + (Url ?? "").TrimStart('/');
            }
        }

        public void Sync()
        {
            var address = Address;
            if (address == null) throw new InvalidOperationException("Es ist kein WebAkte-Server eingestellt.");
            var boundary = "----webakte" + Guid.NewGuid().ToString("N");
            using (var body = new MemoryStream())
            {
                void Part(string name, string fileName, byte[] data)
                {
                    var head = "--" + boundary + "\r\nContent-Disposition: form-data; name=\"" + name + "\"" +
                               (fileName == null ? "" : "; filename=\"" + fileName + "\"") + "\r\n\r\n";
                    var bytes = Encoding.UTF8.GetBytes(head);
                    body.Write(bytes, 0, bytes.Length);
                    body.Write(data, 0, data.Length);
                    body.Write(new byte[] { 13, 10 }, 0, 2);
                }
                Part("kanzleiid", null, Encoding.UTF8.GetBytes(KanzleiID.ToString()));
                Part("login", null, Encoding.UTF8.GetBytes(Login ?? ""));
                Part("pwd", null, Encoding.UTF8.GetBytes(PWD ?? ""));
                Part("request", null, Encoding.UTF8.GetBytes(Request ?? ""));
                for (int i = 0; i < FileUploads.Count; i++)
                    Part("file" + i, Path.GetFileName(FileUploads[i].Dateiname), FileUploads[i].Content ?? new byte[0]);
                var end = Encoding.UTF8.GetBytes("--" + boundary + "--\r\n");
                body.Write(end, 0, end.Length);

                using (var web = new WebClient())
                {
                    web.Headers[HttpRequestHeader.ContentType] = "multipart/form-data; boundary=" + boundary;
                    Response = Encoding.UTF8.GetString(web.UploadData(address, "POST", body.ToArray()));
                }
            }
        }
    }

    /// <summary>A document to upload with its WebAkte data; Load reads its content.</summary>
    public class File
    {
        public string Aktennummer { get; set; }
        public string Dateiname { get; set; }
        public string Datum { get; set; }
        public string Dokumentdatum { get; set; }
        public string Dokumenttitel { get; set; }
        public string Erstelldatum { get; set; }
        public string Rubrum { get; set; }
        public byte[] Content { get; private set; }

        public void Load(string fileName)
        {
            Content = System.IO.File.ReadAllBytes(fileName);
        }
    }
}
