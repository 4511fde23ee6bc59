using System.Security.Cryptography;
using System.Text;
using LandaRen.Core.Encryption;
using Xunit;

namespace LandaRenCore.Tests
{
    public class EncryptionTests
    {
        [Fact]
        public void AesEncryptionRoundTripsWithKeyAndIV()
        {
            var aes = new AesEncryption();
            byte[] key = aes.GenerateRandomNumber(32), iv = aes.GenerateRandomNumber(16);
            byte[] cipher = aes.Encrypt(Encoding.UTF8.GetBytes("recording data"), key, iv);
            Assert.Equal("recording data", Encoding.UTF8.GetString(aes.Decrypt(cipher, key, iv)));
        }

        [Fact]
        public void DigitalSignatureVerifiesOnlyTheSignedHash()
        {
            var signature = new DigitalSignature();
            signature.AssignNewKey();
            using (var sha = SHA256.Create())
            {
                byte[] hash = sha.ComputeHash(Encoding.UTF8.GetBytes("document"));
                byte[] signed = signature.SignData(hash);
                Assert.True(signature.VerifySignature(hash, signed));
                Assert.False(signature.VerifySignature(sha.ComputeHash(Encoding.UTF8.GetBytes("altered")), signed));
            }
        }
    }
}
