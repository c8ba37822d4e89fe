using System;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace PSVAgent4s
{
    /// <summary>
    /// Sends the agent's data to another system: HTTP POST (form-urlencoded) or raw TCP.
    /// </summary>
    public static class Interface
    {
        public static string SendHttpPost(string url, string postData)
        {
            using (WebClient wc = new WebClient())
            {
                wc.Headers[HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";
                return wc.UploadString(url, "POST", postData);
            }
        }

        /// <summary>
        /// Sends the data and returns what comes back until the other side closes or stays quiet for two seconds.
        /// </summary>
        public static string SendTcp(string data, string ip, int port)
        {
            using (TcpClient client = new TcpClient(ip, port))
            {
                NetworkStream stream = client.GetStream();
                byte[] b = Encoding.ASCII.GetBytes(data);
                stream.Write(b, 0, b.Length);
                stream.ReadTimeout = 2000;
                StringBuilder sb = new StringBuilder();
                byte[] buf = new byte[4096];
                try
                {
                    int n;
                    while ((n = stream.Read(buf, 0, buf.Length)) > 0)
                        sb.Append(Encoding.ASCII.GetString(buf, 0, n));
                }
                catch (System.IO.IOException)
                {
                }
                return sb.ToString();
            }
        }
    }
}
