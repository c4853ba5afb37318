// Usage: SolvoViaExample.exe KEY STRING [STRING ...]
// Encrypts the strings with the key's bytes, then decrypts them back.
using System;
using System.Linq;
using System.Text;

namespace SolvoViaExample
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            byte[] key = Encoding.UTF8.GetBytes(args[0]);
            string[] plain = args.Skip(1).ToArray();
            string[] secret = null;
            string[] back = null;
            int count = 0;
            var cipher = new SolvoVia.SolvoVia();
            cipher.NewEncrypt(key, ref plain, ref secret, true, ref count);
            Console.WriteLine("Encrypted: " + string.Join(" ", secret));
            cipher.NewDecrypt(key, ref secret, ref back, true, ref count);
            Console.WriteLine("Decrypted: " + string.Join(" ", back));
        }
    }
}
