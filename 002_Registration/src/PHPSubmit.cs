/*
 * Sends a synchronous form-encoded POST to the given URL and hands the response body back through
 * the ref parameter. On any error it shows a message box and leaves ReturnString as it was passed
 * in.
 */
using System;
using System.Text;
using System.Net;
using System.IO;

namespace Registration
{
    public class PHPSubmit
    {
        public PHPSubmit()
        {            
        }

        //Submit POST request to PHP server
        public static void Submit(string postData, string URL, ref string ReturnString)
        {
            try
            {
                // The Uri constructor throws UriFormatException on a malformed URL, which the
                // catch below handles.
                HttpWebRequest RegServer = (HttpWebRequest)WebRequest.Create(new Uri(URL));
                RegServer.Method = "POST";
                byte[] bytearray = Encoding.UTF8.GetBytes(postData);
                RegServer.ContentType = "application/x-www-form-urlencoded";
                // Uses the UTF-8 byte count rather than the character count, so "é" counts as 2.
                RegServer.ContentLength = bytearray.Length;
                Stream stream = RegServer.GetRequestStream();
                stream.Write(bytearray, 0, bytearray.Length);
                // Closing the request stream finishes the body before GetResponse is called.
                stream.Close();

                //get return string
                HttpWebResponse POSTResponse = (HttpWebResponse)RegServer.GetResponse();
                // Reads the body with StreamReader's default UTF-8 decoding.
                StreamReader sr = new StreamReader(POSTResponse.GetResponseStream());
                ReturnString = sr.ReadToEnd();
                POSTResponse.Close();

            }
            catch (Exception e)
            {
                // GetResponse throws WebException on error status codes, so those replies also end
                // up here.
                Microsoft.VisualBasic.Interaction.MsgBox(e.ToString(), Microsoft.VisualBasic.MsgBoxStyle.OkOnly, null);
            }
        }
    }
}
