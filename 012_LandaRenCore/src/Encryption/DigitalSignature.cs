using System.Security.Cryptography;

namespace LandaRen.Core.Encryption
{
    /// <summary>
    /// This class provides a mechanism to "sign" data using the RSA algorithm
    /// and the public-private key pair associated with RSA algorithm
    /// </summary>
    public class DigitalSignature
    {
        public RSAParameters PublicKey { get; set; }
        public RSAParameters PrivateKey { get; set; }

        /// <summary>
        /// Assigns new public-private key pair to <see cref="PublicKey"/> and
        /// <see cref="PrivateKey"/> properties 
        /// </summary>
        public void AssignNewKey()
        {
            // The keys live only in these properties. The provider is discarded, and
            // PersistKeyInCsp is false so nothing stays in the key container.
            using (var rsa = new RSACryptoServiceProvider(2048))
            {
                rsa.PersistKeyInCsp = false;
                // false exports only modulus and exponent; true also includes the private
                // components that SignData needs.
                PublicKey = rsa.ExportParameters(false);
                PrivateKey = rsa.ExportParameters(true);
            }
        }

        /// <summary>
        /// This method signs the <paramref name="hashOfDataToSign"/> using the <see cref="PrivateKey"/>.
        /// Since it is signed using the <see cref="PrivateKey"/>, this method should ideally be called
        /// by the person who wants to sign the data.
        /// </summary>
        /// <param name="hashOfDataToSign">This should be the SHA256-"hashed" (not encrypted) 
        /// version of the original data</param>
        /// <returns></returns>
        public byte[] SignData(byte[] hashOfDataToSign)
        {
            // The 2048 size is replaced by whatever key ImportParameters loads.
            using (var rsa = new RSACryptoServiceProvider(2048))
            {
                rsa.PersistKeyInCsp = false;
                // PrivateKey must hold the private components from AssignNewKey or an assignment;
                // a default struct or a public-only key makes signing throw.
                rsa.ImportParameters(PrivateKey);
                var rsaFormatter = new RSAPKCS1SignatureFormatter(rsa);
                // The hash passed in must be 32 bytes to match SHA256, or CreateSignature throws.
                // The formatter signs the given bytes and does not hash them itself.
                rsaFormatter.SetHashAlgorithm("SHA256");
                return rsaFormatter.CreateSignature(hashOfDataToSign);
            }
        }

        /// <summary>
        /// Overloaded method for <see cref="SignData(byte[])"/>. This one allows us to pass a key (private) directly
        /// to perform the sign operation
        /// </summary>
        /// <param name="hashOfDataToSign">This should be the SHA256-"hashed" (not encrypted) 
        /// version of the original data</param>
        /// <param name="keyToUse">This should be the RSAParameter private key that will be used 
        /// for signing the <paramref name="hashOfDataToSign"/></param>
        /// <returns></returns>
        public byte[] SignData(byte[] hashOfDataToSign, RSAParameters keyToUse)
        {
            using (var rsa = new RSACryptoServiceProvider(2048))
            {
                rsa.PersistKeyInCsp = false;
                // keyToUse must contain private components; the PrivateKey property is neither
                // read nor changed.
                rsa.ImportParameters(keyToUse);
                var rsaFormatter = new RSAPKCS1SignatureFormatter(rsa);
                rsaFormatter.SetHashAlgorithm("SHA256");
                return rsaFormatter.CreateSignature(hashOfDataToSign);
            }

        }

        /// <summary>
        /// This method verifies if a <paramref name="signature"/> for the <paramref name="hashOfDataToSign"/>
        /// is indeed signed by the owner of the <see cref="PublicKey"/>. The <paramref name="signature"/> is 
        /// "decrypted" using the <see cref="PublicKey"/> and then the <paramref name="hashOfDataToSign"/> is compared
        /// against the result.
        /// </summary>
        /// <param name="hashOfDataToSign">This should be the SHA256-"hashed" (not encrypted) 
        /// version of the original data</param>
        /// <param name="signature">This should be the "signed" version of the <paramref name="hashOfDataToSign"/></param>
        /// <returns></returns>
        public bool VerifySignature(byte[] hashOfDataToSign, byte[] signature)
        {
            using (var rsa = new RSACryptoServiceProvider(2048))
            {
                //No need to store the key in the CSP. We already have the key information
                //PersistKeyInCsp defaults to false
                rsa.ImportParameters(PublicKey);
                // Verification needs only PublicKey; a mismatched key or altered hash returns
                // false instead of throwing.
                var rsaDeformatter = new RSAPKCS1SignatureDeformatter(rsa);
                // Must name the same hash algorithm that signing used, or every signature fails to
                // verify.
                rsaDeformatter.SetHashAlgorithm("SHA256");
                return rsaDeformatter.VerifySignature(hashOfDataToSign, signature);
            }

        }

        /// <summary>
        /// Overloaded method. This one allows us to pass the key (public) directly instead of 
        /// using the keys defined by the class properties <see cref="PublicKey"/> and <see cref="PrivateKey"/>
        /// </summary>
        /// <param name="hashOfDataToSign">This should be the SHA256-"hashed" (not encrypted) 
        /// version of the original data</param>
        /// <param name="signature">This should be the "signed" version of the <paramref name="hashOfDataToSign"/></param>
        /// <param name="keyToUse">This should be the RSAParameter public key that will be used 
        /// for verifying the <paramref name="signature"/></param>
        /// <returns></returns>
        public bool VerifySignature(byte[] hashOfDataToSign, byte[] signature, RSAParameters keyToUse)
        {
            using (var rsa = new RSACryptoServiceProvider(2048))
            {
                //No need to store the key in the CSP. We already have the key information
                //PersistKeyInCsp defaults to false
                rsa.ImportParameters(keyToUse);
                var rsaDeformatter = new RSAPKCS1SignatureDeformatter(rsa);
                rsaDeformatter.SetHashAlgorithm("SHA256");
                return rsaDeformatter.VerifySignature(hashOfDataToSign, signature);
            }
        }
    }

}
