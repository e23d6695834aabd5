/*
 * Handles license activation by posting a serial key, program name and installation code to a
 * registration server and by checking a stored license file against an RSA public key.
 * CheckActivation reads the file text and passes it to DecryptMessage. DecryptMessage uses
 * FindCodes to split the text into a Base64 signature and a Base64 payload, verifies the SHA1 RSA
 * signature over the payload, and then uses CheckCodes to compare the hardware part of the payload
 * with the given HardwareID. On a match, Activate can write the text back out as the license file,
 * and it sets the shared static AppActivated flag. CheckHeader reads the "Success" prefix of a
 * server reply.
 */
using System;
using System.Text;
using System.IO;
using System.Security.Cryptography;

namespace Registration
{
    public class Activation
    {
        public static bool AppCanRun;
        /// <summary>
        /// Set to true only by Activate; nothing shown here sets it back to false.
        /// </summary>
        public static bool AppActivated = false;
        /// <summary>
        /// A UTF8Encoding held as Object; CheckCodes casts it to Encoding to turn payload bytes
        /// into text.
        /// </summary>
        public static Object byteConverter = new UTF8Encoding();
        public static String LicenseFileName = "ProgramInfo.ini";        
        static String CompanyName = "\\Calsavex\\";
        /// <summary>
        /// Computed once when the type is first used; Activate appends Program, a backslash and
        /// LicenseFileName to build the license path inside the roaming application data folder.
        /// </summary>
        static String AppDataFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + CompanyName;

        public Activation()
        {
        }

        //This Subroutine submits the activation request to the registration server.  You can output what it returns to ReturnString.
        public static void SubmitActivationRequest(String SerialKey, String Program, string InstallationCode,String URL, String SendEmailtoUser, ref String ReturnString)
        {              
            // Builds a form body of key=value pairs joined by &, with each value inserted as
            // given.
            String PostData = "SerialKey=" + SerialKey + "&Program=" + Program + "&InstallationCode=" + InstallationCode + "&SendEmail=" + SendEmailtoUser;
            PHPSubmit.Submit(PostData, URL, ref ReturnString);
            // Removes surrounding whitespace from the reply so that CheckHeader's fixed-offset
            // prefix test lines up.
            ReturnString = ReturnString.Trim();            
        }


        //You can also manually enter the Activation code.
        public void ManualActivation(String SerialKey, String Program, string InstallationCode, string URL, bool SendEmailtoUser, ref string ReturnString)
        {
            // Convert.ToString turns the bool into "True" or "False" for the SendEmail field.
            SubmitActivationRequest(SerialKey, Program, InstallationCode, URL, Convert.ToString(SendEmailtoUser), ref ReturnString);
        }        

        //Check Activation
        public static object CheckActivation(string Program, String Location, string HardwareID, bool ActivateForFirstTime, string PublicKeyString)
        {
            try
            {
                String OutputString;
                using (StreamReader sr = new StreamReader(Location))
                {
                    OutputString = sr.ReadToEnd();
                }

                // DecryptMessage returns true, false or null, and true.Equals treats null the same
                // as false.
                if (true.Equals(DecryptMessage(OutputString, Program, ActivateForFirstTime, HardwareID, PublicKeyString)))
                    return  true;
                else
                    return  false;
            }
            catch (Exception e)
            {
                // Any failure, such as a missing or unreadable file, gives false.
                return false;
            }
        }

        //Decrypt Message
        public static object DecryptMessage(string totalmessage, string Program, bool ActivateforFirstTime, string HardwareID, string PublicKeyString)
        {
            try
            {
                string Signature = null;
                string CryptedMessage = null;                

                //find signature and activation code
                FindCodes(totalmessage, ref Signature, ref CryptedMessage);

                //convert the signature and Message string to a byte array.
                byte[] bytesSignature = Convert.FromBase64String(Signature);
                // Convert.FromBase64String throws FormatException on text that is not Base64; the
                // catch below handles it.
                byte[] bytesCryptMessage = Convert.FromBase64String(CryptedMessage);

                //import the key file
                RSACryptoServiceProvider csp = new RSACryptoServiceProvider();
                // Expects the RSA key XML produced by RSACryptoServiceProvider.ToXmlString, for
                // example Keypair.Publickey.
                csp.FromXmlString(PublicKeyString);
                
                //verifydata if true return activation code 
                if (csp.VerifyData(bytesCryptMessage, new SHA1CryptoServiceProvider(), bytesSignature))
                {
                    //check hardware ID
                    if (true.Equals(CheckCodes(bytesCryptMessage, HardwareID)))
                    {
                        // Stores the signature and payload back to back with no separator;
                        // FindCodes can split them again at the first '='.
                        Activate(Program, Signature + CryptedMessage, ActivateforFirstTime);                        
                        return true;
                    }
                        else
                    {
                            //corrupt codes
                        return false;
                    }                        
                }                
                    //not authentic activation code
                    
            }
            catch (Exception e)
            {
                // Shows the full exception in a message box, then falls through to return null.
                Microsoft.VisualBasic.Interaction.MsgBox(e.ToString(), Microsoft.VisualBasic.MsgBoxStyle.OkOnly, null);
            }
            // Also reached when signature verification fails, so callers see null rather than
            // false.
            return null;
        }

        //Activate Application
        public static void Activate(string Program, string OutputString, bool ActivateforFirstTime)
        {
            // Writes the file only on first activation; later checks read a file that already
            // holds this text.
            if (ActivateforFirstTime)
            {
                // StreamWriter does not create folders, so this throws if the program's data
                // folder is missing.
                using (StreamWriter sw = new StreamWriter(AppDataFolder + Program + "\\" + Convert.ToString(LicenseFileName)))
                {
                    sw.Write(OutputString);
                }
            }

            AppActivated = true;
        }

        //Find Codes
        public static void FindCodes(string TotalString, ref string Signature, ref string ActivationCode)
        {
            // Counts the characters before the first '='.
            int count = 0;
            foreach (char c in TotalString)
            {
                if (c.ToString() == "=") break;
                count++;
            }            
            
            int index = count;
            // Includes the '=' in the signature. For example, "AbC=xyz" gives Signature "AbC=" and
            // ActivationCode "xyz". Text with no '=' makes index equal to the length, and
            // Substring then throws ArgumentOutOfRangeException.
            Signature = TotalString.Substring(0, index + 1);
            ActivationCode = TotalString.Substring(index + 1, Microsoft.VisualBasic.Strings.Len(TotalString) - (index + 1));
        }

        //Check Header
        public static void CheckHeader(ref string returnstring, ref bool Success)
        {            
            // Starts as false, so any reply that fails the prefix test reports failure.
            Success = false;

            //Check to see if message was successful, otherwise, message was sent back to debug, and HTML Tags are still in the string
            string Error = returnstring.Length >= 7 ? returnstring.Substring(0, 7) : returnstring;

            // For example, "Success:ABC" matches here. The character at index 7 is skipped as a
            // separator, and returnstring becomes "ABC". Replies of length 7 or 8 become empty.
            if (Error == "Success")
            {
                returnstring = returnstring.Length > 8 ? returnstring.Substring(8, returnstring.Length - 8) : String.Empty;
                Success = true;
            }
        }

        //Check to see if activation code is failed
        //Parameters: (byte[]ActivationCode, string HardwareID)
        public static object CheckCodes(byte[] bytesActivationCode, string HardwareID)
        {
            //Check to see if activation code is based on this HardwareID            
            string result, Trialvalue, Hardwarevalue;
            // The verified payload is UTF-8 text in the form "trial&hardware".
            result = ((Encoding)byteConverter).GetString(bytesActivationCode);

            int count=0;
            foreach (char c in result)
            {
                if (c.ToString() == "&") break;
                count++;
            }

            // For example, "30&ABC123" gives Trialvalue "30" and Hardwarevalue "ABC123". A payload
            // without '&' makes the Substring below throw.
            int index = count;
            
            Trialvalue = result.Substring(0, index);
            Hardwarevalue = result.Substring(index + 1, result.Length - (index + 1));
            // Uses an exact, case-sensitive comparison; Trialvalue plays no part in the result.
            if (Hardwarevalue == HardwareID)
                return true;
            else
                return false;        
        }         
    }
}
