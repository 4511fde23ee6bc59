using System;
using System.IO;
using LandaRen.Core.Exceptions;
using LandaRen.Core.Utilities;
using Xunit;

namespace LandaRenCore.Tests
{
    public class UtilitiesTests
    {
        [Fact]
        public void StringConversionsFallBackToTheDefault()
        {
            Assert.Equal(1234, "1,234".ToInt());
            Assert.Equal(7, "seven".ToInt(7));
            Assert.Equal(-1, "".ToInt(-1));
            Assert.Equal("5551234567", "(555) 123-4567".ToNumeric());
            Assert.False(Change.ToBool((object)false));
            Assert.True(Change.ToBool((object)1, false));
        }

        [Fact]
        public void FileUtilityWritesAppendsReadsAndDeletes()
        {
            string path = Path.Combine(Path.GetTempPath(), FileUtility.GenerateRandomFilename("txt"));
            FileUtility.WriteTextToFile("first", path);
            FileUtility.AppendTextToFile("second", path);
            Assert.Equal("first" + Environment.NewLine + "second" + Environment.NewLine, FileUtility.GetFileText(path));

            FileUtility.DeleteIfExists(path);
            Assert.False(File.Exists(path));
            Assert.Equal(string.Empty, FileUtility.GetFileText(path));
        }

        [Fact]
        public void FileUtilitySerializesAndDeserializesAnObject()
        {
            var copy = (int[])FileUtility.DeserializeObject(FileUtility.SerializeObject(new[] { 3, 1, 4 }));
            Assert.Equal(new[] { 3, 1, 4 }, copy);
        }

        [Fact]
        public void EncryptionRoundTripsWithAHashedKey()
        {
            string cipher = Encryption.Encrypt("user=jdoe&msg=hello", "FEEDBACK_ENCRYPTION_KEY", true);
            Assert.NotEqual("user=jdoe&msg=hello", cipher);
            Assert.Equal("user=jdoe&msg=hello", Encryption.Decrypt(cipher, "FEEDBACK_ENCRYPTION_KEY", true));
        }

        [Fact]
        public void Aes256RoundTrips()
        {
            Assert.Equal("secret text", AesEncryption.Decrypt256(AesEncryption.Encrypt256("secret text")));
        }

        [Fact]
        public void ExceptionTextHoldsEveryInnerException()
        {
            var text = new InvalidOperationException("outer", new IOException("inner")).ExceptionAsText();
            Assert.Contains("System.InvalidOperationException: outer", text);
            Assert.Contains("Inner exception:", text);
            Assert.Contains("System.IO.IOException: inner", text);
        }
    }
}
