// Stand-in for Simple MAPI mail (mapi32.dll MAPISendMail), which this machine lacks: a message and its
// attachments are written as one RFC 822 / MIME .eml file into the outbox folder
// LocalApplicationData/Outbox (created when missing). Shared by the callers' classes in this project.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SimpleMAPI
{
    public static class Outbox
    {
        public static string Folder
        {
            get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Outbox"); }
        }

        /// <summary>Writes the message and returns the path of the .eml file.</summary>
        public static string Write(IEnumerable<string> recipients, string subject, string body, IEnumerable<string> attachments)
        {
            Directory.CreateDirectory(Folder);
            string boundary = "=_" + Guid.NewGuid().ToString("N");
            StringBuilder sb = new StringBuilder();
            sb.Append("Date: ").Append(DateTime.Now.ToString("r")).Append("\r\n");
            sb.Append("To: ").Append(string.Join(", ", recipients)).Append("\r\n");
            sb.Append("Subject: ").Append(subject ?? "").Append("\r\n");
            sb.Append("MIME-Version: 1.0\r\n");
            sb.Append("Content-Type: multipart/mixed; boundary=\"").Append(boundary).Append("\"\r\n\r\n");
            sb.Append("--").Append(boundary).Append("\r\nContent-Type: text/plain; charset=utf-8\r\n\r\n");
            sb.Append(body ?? "").Append("\r\n");
            foreach (string file in attachments)
            {
                string name = Path.GetFileName(file);
                sb.Append("--").Append(boundary).Append("\r\n");
                sb.Append("Content-Type: application/octet-stream; name=\"").Append(name).Append("\"\r\n");
                sb.Append("Content-Transfer-Encoding: base64\r\n");
                sb.Append("Content-Disposition: attachment; filename=\"").Append(name).Append("\"\r\n\r\n");
                sb.Append(Convert.ToBase64String(File.ReadAllBytes(file), Base64FormattingOptions.InsertLineBreaks)).Append("\r\n");
            }
            sb.Append("--").Append(boundary).Append("--\r\n");
            string path = Path.Combine(Folder, DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") + "-" + Guid.NewGuid().ToString("N").Substring(0, 8) + ".eml");
            File.WriteAllText(path, sb.ToString());
            return path;
        }
    }
}
