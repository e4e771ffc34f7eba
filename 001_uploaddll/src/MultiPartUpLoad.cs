/*
 * Builds a multipart/form-data request body in memory and posts it to one server URL. The
 * constructor keeps the URL and allocates the body stream. Each Write method appends one part,
 * starting with the boundary line. UpLoad appends the closing boundary, closes the stream, sends
 * the bytes with WebClient and returns the raw reply. Every Write call must therefore come before
 * UpLoad, and an instance serves a single request, because writing to the closed stream afterwards
 * throws.
 */
using System;
using System.IO;
using System.Net;
using System.Text;

namespace upload_dll
{
    public class MultiPartUpLoad
    {
        public string sbsm; //上传结果
        /// <summary>
        /// WEB SERVER的地址
        /// </summary>
        private string m_host=null;
        /// <summary>
        /// WEB SERVER 上的脚本路径
        /// </summary>
        private string m_url = null;
        public MultiPartUpLoad(string serverurl)
        {
            m_url_all = serverurl;
            string host = serverurl.Replace("http://", "");
            int iend = host.IndexOf("/");
            if (iend < 0)
            {
                m_host = host;
                m_url = "/";
            }
            else
            {
                m_host = host.Substring(0, iend);
                m_url = host.Substring(iend);
            }

            m_RequestBody = new MemoryStream(4096);
        }
        /// <summary>
        /// 编码
        /// </summary>
        static Encoding C_Encoding = Encoding.Default;
        string m_url_all = null;

        MemoryStream m_RequestBody = null;
        /// <summary>
        /// Each part's delimiter is the boundary from C_HttpHead_3 with two extra leading hyphens.
        /// The end tag adds a trailing "--". Changing the boundary means changing all three
        /// constants together.
        /// </summary>
        const string C_SpiltTag = "-----------------------------7d76d1210bdc";
        const string C_SpiltTag_End = "-----------------------------7d76d1210bdc--";
        const string C_TextValueTag = "Content-Disposition: form-data; name=\"{0}\"";
        const string C_ZipFileTag = "Content-Disposition: form-data; name=\"{0}\"; filename=\"{1}\"\r\nContent-Type: application/x-zip-compressed";

        const string C_HttpHead_1 = "Cache-Control: no-cache";
        const string C_HttpHead_2 = "Connection: Keep-Alive";
        const string C_HttpHead_3 = "Content-Type: multipart/form-data; boundary=---------------------------7d76d1210bdc";
        const string C_HttpHead_4 = "Accept: image/gif, image/x-xbitmap, image/jpeg, image/pjpeg, application/x-shockwave-flash, application/vnd.ms-excel, application/msword, application/vnd.ms-powerpoint, */*";
        const string C_HttpHead_5 = "Accept-Encoding: gzip, deflate";
        const string C_HttpHead_6 = "Accept-Language: zh-cn";
        const string C_HttpHead_7 = "User-Agent: Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 5.1; .NET CLR 1.1.4322; .NET CLR 2.0.50727)";

        /// <summary>
        /// The emitted part is the delimiter and CRLF, then the Content-Disposition header and CRLF
        /// CRLF, where the blank line ends the part headers, then the value and CRLF.
        /// </summary>
        public void WriteTextItem(string itemname, string itemvalue)
        {

            byte[] b = C_Encoding.GetBytes(C_SpiltTag);
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);

            b = C_Encoding.GetBytes(string.Format(C_TextValueTag, itemname));
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);

            b = C_Encoding.GetBytes(itemvalue);
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);
        }
        /// <summary>
        /// Writes exactly the same bytes as WriteTextItem.
        /// </summary>
        public void WriteTextItem2(string itemname, string itemvalue)
        {

            byte[] b = C_Encoding.GetBytes(C_SpiltTag);
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);

            b = C_Encoding.GetBytes(string.Format(C_TextValueTag, itemname));
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);

            b = C_Encoding.GetBytes(itemvalue);
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);
        }
        /// <summary>
        /// Writes exactly the same bytes as WriteTextItem.
        /// </summary>
        public void WriteTextItem3(string itemname, string itemvalue)
        {

            byte[] b = C_Encoding.GetBytes(C_SpiltTag);
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);

            b = C_Encoding.GetBytes(string.Format(C_TextValueTag, itemname));
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);

            b = C_Encoding.GetBytes(itemvalue);
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);
        }
        /// <summary>
        /// Writes exactly the same bytes as WriteTextItem.
        /// </summary>
        public void WriteTextItem4(string itemname, string itemvalue)
        {

            byte[] b = C_Encoding.GetBytes(C_SpiltTag);
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);

            b = C_Encoding.GetBytes(string.Format(C_TextValueTag, itemname));
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);

            b = C_Encoding.GetBytes(itemvalue);
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);
        }

        /// <summary>
        /// The filename sent is the filepath argument exactly as passed, directory included. The
        /// part always declares application/x-zip-compressed, whatever the file holds.
        /// </summary>
        public void WriteFile(string itemname, string filepath)
        {
            byte[] b = C_Encoding.GetBytes(C_SpiltTag);
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);

            b = C_Encoding.GetBytes(string.Format(C_ZipFileTag, itemname, filepath));
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);

            // The file is copied into the body in 512-byte chunks. A 1300-byte file is read as
            // 512, 512 and 276 bytes, and the loop ends when Read returns 0.
            b = new byte[512];
            int readbytes = 0;
            FileStream fs = new FileStream(filepath, FileMode.Open, FileAccess.Read);
            while ((readbytes = fs.Read(b, 0, 512)) > 0) m_RequestBody.Write(b, 0, readbytes);
            fs.Close();
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);
        }

        public byte[] UpLoad()
        {
            // The closing delimiter must come after every part, so nothing can be added once it is
            // written.
            byte[] b = C_Encoding.GetBytes(C_SpiltTag_End);
            m_RequestBody.Write(b, 0, b.Length);
            m_RequestBody.WriteByte(0x0D);
            m_RequestBody.WriteByte(0x0A);
            // ToArray still returns the contents of a closed MemoryStream, so closing first does
            // not lose the body.
            m_RequestBody.Close();
            byte[] data = m_RequestBody.ToArray();

            WebClient wc = new WebClient();
            wc.Headers.Add(C_HttpHead_1);
            // This header carries the boundary the server uses to split the body, and it must
            // match C_SpiltTag minus its two leading hyphens.
            wc.Headers.Add(C_HttpHead_3);
            wc.Headers.Add(C_HttpHead_4);
            wc.Headers.Add(C_HttpHead_5);
            wc.Headers.Add(C_HttpHead_6);
            wc.Headers.Add(C_HttpHead_7);
            // UploadData returns the response body as bytes and throws WebException on an error
            // status. Because Accept-Encoding is sent and WebClient does not decompress by
            // default, a compressed reply is returned as is.
            byte[] rsp = wc.UploadData(m_url_all, "POST", data);
            wc.Dispose();

            return rsp;
        }
    }
}
