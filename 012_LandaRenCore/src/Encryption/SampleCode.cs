using System;
using System.Security.Cryptography;
using System.Text;

namespace LandaRen.Core.Encryption
{
    /// <summary>
    /// The only purpose of this class is to test encryption classes
    /// </summary>
    public class SampleCode
    {
        private const string original = "This is my encryption test. Encrypting it now.";

        /// <summary>
        /// This method hashes the specified password
        /// </summary>
        public void SampleUsingPasswordHashing()
        {
            // Hashes the sample sentence as though it were a password; the output is base64 so it
            // can be printed.
            byte[] hashedPassword = PasswordHashing.SmartHashPassword(Encoding.UTF8.GetBytes(original));
            Console.WriteLine("Original Password: {0}", original);
            Console.WriteLine("Hashed password: {0}", Convert.ToBase64String(hashedPassword));
        }
        /// <summary>
        /// This method uses <see cref="HybridEncryption"/> class to encrypt, decrypt, and sign data.
        /// </summary>
        public void SampleCodeUsingHybridEncryption()
        {
            HybridEncryption hybridEncryption = new HybridEncryption();
            RsaWithRsaParameterKey sourceKey = new RsaWithRsaParameterKey();
            sourceKey.AssignKey();
            DigitalSignature sourceSignature = new DigitalSignature();
            sourceSignature.AssignNewKey();

            // Each party object holds only the half of a key pair it would have, to mimic the
            // sender and receiver sides.
            RsaWithRsaParameterKey destinationKey = new RsaWithRsaParameterKey { PublicKey = sourceKey.PublicKey };
            RsaWithRsaParameterKey destinationPrivateKey = new RsaWithRsaParameterKey { PrivateKey = sourceKey.PrivateKey };
            // The sender signs with the source signing private key; verification later uses the
            // matching public key.
            DigitalSignature destinationSignature = new DigitalSignature
            {
                PrivateKey = sourceSignature.PrivateKey
            };
            DigitalSignature destinationPublicKeyOfSource = new DigitalSignature
            {
                PublicKey = sourceSignature.PublicKey
            };

            try
            {
                // Encryption uses the receiver public key and the sender private signing key.
                EncryptedPacket packet = hybridEncryption.EncryptData(Encoding.UTF8.GetBytes(original),
                                                              destinationKey, destinationSignature);
                Console.WriteLine("Original Message: {0}", original);
                Console.WriteLine("Encrypted Text: {0}", Convert.ToBase64String(packet.EncryptedData));

                //We will decrypt the data now
                var decryptedMessage = hybridEncryption.DecryptData(packet, destinationPrivateKey, destinationPublicKeyOfSource);
                Console.WriteLine("Decrypted Message: {0}", Encoding.UTF8.GetString(decryptedMessage));

                // Holds the console open until Enter is pressed, so this sample blocks.
                Console.ReadLine();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }

        }
        /// <summary>
        /// This method uses simple RSA encryption with key size of 2048 to encrypt, decrypt and sign data
        /// </summary>
        public void SampleRsaEncryption()
        {
            RsaWithRsaParameterKey rsaSource = new RsaWithRsaParameterKey();
            rsaSource.AssignKey();


            RsaWithRsaParameterKey rsaDestination = new RsaWithRsaParameterKey();
            // Plain RSA only encrypts short messages, well under the 256 byte modulus of a 2048
            // bit key, which is why the hybrid sample exists.
            byte[] encryptedData = rsaDestination.EncryptData(Encoding.UTF8.GetBytes(original), rsaSource.PublicKey);
            Console.WriteLine("Original Message: {0}", original);
            Console.WriteLine("Encrypted Text: {0}", Convert.ToBase64String(encryptedData));
            //Source will use his private key to decrypt data.
            //Public key that was used by Destination will not be able to decrypt it.
            byte[] decryptedData = rsaDestination.DecryptData(encryptedData, rsaSource.PrivateKey);
            Console.WriteLine("Decrypted Message: {0}", Encoding.UTF8.GetString(decryptedData));
        }
        /// <summary>
        /// This method uses AES (Rijndael) algorithm to encrypt and decrypt data
        /// </summary>
        public void SampleUsingAesEncryption()
        {
            AesEncryption aesEncryption = new AesEncryption();
            // 32 bytes selects AES-256; the IV is 16 bytes, one block. Decryption needs the same
            // pair.
            byte[] key = aesEncryption.GenerateRandomNumber(32);
            byte[] iv = aesEncryption.GenerateRandomNumber(16);

            byte[] encryptedData = aesEncryption.Encrypt(Encoding.UTF8.GetBytes(original), key, iv);
            Console.WriteLine("Original Message: {0}", original);
            Console.WriteLine("Encrypted Text: {0}", Convert.ToBase64String(encryptedData));
            byte[] decryptedData = aesEncryption.Decrypt(encryptedData, key, iv);
            Console.WriteLine("Decrypted Message: {0}", Encoding.UTF8.GetString(decryptedData));
        }

        /// <summary>
        /// This method shows how a digital signature can be used to sign data.
        /// It uses RSA algorithm.
        /// </summary>
        public void SampleUsingDataSigning()
        {
            DigitalSignature digitalSignature = new DigitalSignature();
            digitalSignature.AssignNewKey();

            //We will need to obtain hash of the original data
            byte[] originalMessage = Encoding.UTF8.GetBytes(original);
            AesEncryption aesEncryption = new AesEncryption();
            byte[] hashedData;

            //For the purpose of signing, we will use HMAC algorithm with a random key

            using (HMACSHA256 hmac = new HMACSHA256(aesEncryption.GenerateRandomNumber(32)))
            {
                hashedData = hmac.ComputeHash(originalMessage);
            }

            //Note that we are not signing the original data, but its hashed value
            DigitalSignature signer = new DigitalSignature();
            //Sign the data, using Private Key
            byte[] signature = signer.SignData(hashedData, digitalSignature.PrivateKey);
            Console.WriteLine("Signed Text: {0}", Convert.ToBase64String(signature));
            //Verify the data using Public Key
            bool verified = signer.VerifySignature(hashedData, signature, digitalSignature.PublicKey);
            Console.WriteLine("Is Signature Verified? {0}", verified);
        }
    }
}
