using System;

namespace Registration
{
    public class ErrorReport
    {
        //Sends an error report to the error-report page of the web site.
        public static void GenerateReport(String Details, String Message, String URL)
        {
            String PostData = "Details=" + Details + "&Message=" + Message;
            String ReturnString = String.Empty;
            PHPSubmit.Submit(PostData, URL, ref ReturnString);
        }
    }
}
