/*
 * Encrypts a string with an RSA public key held in the class as XML, using OAEP padding, and
 * returns the ciphertext as Base64.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace ixdeMex.Launcher.ViewModels
{
    static class Encryption
    {
        private static readonly string _publicKey = "<RSAKeyValue><Modulus>xgVAQYrn2VBNuw9cGBLpL+B4NRnw1crfg71NMWsNywfUwR9bILoPCgtoE+Ph4GAerkXqwH862HY9RY5fCshrHVD9EGChUmwgu1vsSw5EAmwJ0R0UnD1zIq2a+4nckEXSPwq2pis452XqP9o0mXm2eJMsRhjZciw9Cb0liJ1pN5s4rw3TrxVw+sMOqe2vChLYFVGLCJPw7U1jLWMwPFFEamIO5bsttiweRY30ZXHcNluzbRCygqb4d/jAQ5YykUPNVkPC+NOGKuPRS7oeWBkCAO5dNgp/ti/PTHrDUVoxFEBawA5xAHtAIuY/1pyOINsaceY7dW0YXfLTFVI04RRMiQ==</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>";

        public static string Encrypt(string plaintext)
        {
            using (var rsa = new RSACryptoServiceProvider(2048))
            {
                rsa.PersistKeyInCsp = false;
                // The imported key replaces the one generated by the constructor; only public key
                // parts are loaded, so this class can encrypt but not decrypt.
                rsa.FromXmlString(_publicKey);

                byte[] data = Encoding.UTF8.GetBytes(plaintext);

                // The true flag selects OAEP padding; input longer than one RSA block allows
                // throws a CryptographicException.
                var buffer = rsa.Encrypt(data, true);

                return Convert.ToBase64String(buffer);
            }
        }
    }
}
