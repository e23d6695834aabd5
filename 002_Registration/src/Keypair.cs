/*
 * Holds an RSA key pair as two XML strings. CreateNewKeys generates a new key and exports it
 * twice: once with its private parameters and once with only its public parameters. The public
 * form is the kind of string Activation.DecryptMessage imports to verify signatures.
 */
using System;
using System.Security.Cryptography;

namespace Registration
{
    public class Keypair
    {
        private string _Publickey;
        private string _Privatekey;

        public Keypair()
        {
            _Publickey = String.Empty;
            _Privatekey = String.Empty;
        }


        public string Publickey  //property
        {
            get { return _Publickey; }   // get method
            set { _Publickey = value; }  // set method
        }

        public string Privatekey  //property
        {
            get { return _Privatekey; }   // get method
            set { _Privatekey = value; }  // set method
        }
        //END PROPERTIES 

        //CreateNewKeys
        public static Keypair CreateNewKeys()
        {
            try
            {
                // Uses the provider's default key size. The provider is disposed after export, but
                // the exported strings stay valid.
                using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider())
                {
                    Keypair rsakeypair = new Keypair();
                    //save with key
                    rsakeypair.Privatekey = rsa.ToXmlString(true);
                    //save only public key
                    rsakeypair.Publickey = rsa.ToXmlString(false);
                    // Returning inside using still disposes the provider first.
                    return rsakeypair;
                }
            }
            catch (Exception ex)
            {
                // Adds the method name to the message and keeps the original exception as
                // InnerException.
                throw new Exception("Keypair.CreateNewKeys():" + ex.Message, ex);
            }
        }
    }
}
