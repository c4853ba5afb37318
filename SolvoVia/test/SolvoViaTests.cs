/*
 * Checks the SolvoVia cipher against a fixed four-byte key by feeding it short strings, a string
 * list and temporary files, then asserting on what comes back. Each test uses only values it
 * builds itself, so tests share no state beyond the readonly key and the cipher field.
 */
using System.IO;
using Xunit;

namespace SolvoVia.Tests
{
    public class SolvoViaTests
    {
        /// <summary>
        /// xUnit builds a new class instance for each test, so every test gets its own cipher.
        /// </summary>
        private readonly byte[] key = { 65, 66, 67, 68 };
        private readonly SolvoVia cipher = new SolvoVia();

        [Fact]
        public void StringComesBackAfterEncrypt()
        {
            string secret = cipher.DeanCrypt(key, "Hello");
            Assert.NotEqual("Hello", secret);
            Assert.Equal("Hello", cipher.DeanDeCrypt(key, secret));
        }

        [Fact]
        public void EmptyKeyLeavesTextAsItIs()
        {
            // An empty key must leave the text unchanged in both directions.
            Assert.Equal("Hello", cipher.DeanCrypt(new byte[0], "Hello"));
            Assert.Equal("Hello", cipher.DeanDeCrypt(new byte[0], "Hello"));
        }

        [Fact]
        public void TextTheShiftTakesPast255IsRefused()
        {
            // For this key, "pizza" must throw ArgumentException in both directions.
            Assert.Throws<System.ArgumentException>(() => cipher.DeanCrypt(key, "pizza"));
            Assert.Throws<System.ArgumentException>(() => cipher.DeanDeCrypt(key, "pizza"));
        }

        [Fact]
        public void ListIsEncryptedInReverseOrderAndComesBack()
        {
            string[] plain = { "one", "two", "three" };
            string[] secret = null;
            string[] back = null;
            int count = 0;
            // The count filled in here is passed unchanged to NewDecrypt below.
            cipher.NewEncrypt(key, ref plain, ref secret, true, ref count);
            // Encrypted items appear in reverse input order, each matching a single DeanCrypt
            // call.
            Assert.Equal(new[] { cipher.DeanCrypt(key, "three"), cipher.DeanCrypt(key, "two"), cipher.DeanCrypt(key, "one") }, secret);
            cipher.NewDecrypt(key, ref secret, ref back, true, ref count);
            Assert.Equal(new[] { "one", "two", "three" }, back);
        }

        [Fact]
        public void FileIsCopiedReversedOrStraight()
        {
            string source = Path.GetTempFileName();
            string copy = source + ".copy";
            File.WriteAllBytes(source, new byte[] { 1, 2, 3, 4 });
            cipher.NewfileSec(source, copy, true);
            Assert.Equal(new byte[] { 4, 3, 2, 1 }, File.ReadAllBytes(copy));
            // The second call overwrites the same copy, so the straight order replaces the
            // reversed one.
            cipher.NewfileSec(source, copy, false);
            Assert.Equal(new byte[] { 1, 2, 3, 4 }, File.ReadAllBytes(copy));
            File.Delete(source);
            File.Delete(copy);
        }

        [Fact]
        public void MissingInputFileIsNotCreatedAndOutputIsKept()
        {
            string source = Path.GetTempFileName();
            string copy = Path.GetTempFileName();
            // GetTempFileName creates the file, so deleting it ensures the source path is missing.
            File.Delete(source);
            Assert.Throws<FileNotFoundException>(() => cipher.NewfileSec(source, copy, true));
            Assert.False(File.Exists(source));
            // The failed call must leave the existing output file in place.
            Assert.True(File.Exists(copy));
            File.Delete(copy);
        }
    }
}
