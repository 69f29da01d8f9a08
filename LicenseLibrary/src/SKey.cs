using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using LicenseLibrary.Encryption;

namespace LicenseLibrary
{
    /// <summary>
    /// A serial key: Base32 text of twelve payload bytes (expiration as yyyyMMdd, device ID, option
    /// bits 1-32, each little-endian) followed by eight bytes of an HMAC-SHA256 of the payload under the
    /// secret phrase. A key that does not decode or verify leaves every value zero.
    /// </summary>
    internal class SKey
    {
        private const int PayloadLength = 12;
        private const int MacLength = 8;
        private readonly byte[] secret;
        private string keyCode = string.Empty;
        private uint options;

        internal SKey(string secretPhrase)
        {
            secret = Encoding.UTF8.GetBytes(secretPhrase ?? string.Empty);
        }

        internal int Value1 { get; private set; }
        internal int Value2 { get; private set; }

        internal string KeyCode
        {
            get { return keyCode; }
            set
            {
                keyCode = value ?? string.Empty;
                Value1 = 0;
                Value2 = 0;
                options = 0;
                byte[] data;
                try
                {
                    data = Utils.FromBase32String(keyCode);
                }
                catch (Exception)
                {
                    return;
                }
                if (data.Length < PayloadLength + MacLength) return;
                byte[] payload = data.Take(PayloadLength).ToArray();
                byte[] mac;
                using (HMACSHA256 h = new HMACSHA256(secret)) mac = h.ComputeHash(payload);
                if (!mac.Take(MacLength).SequenceEqual(data.Skip(PayloadLength).Take(MacLength))) return;
                Value1 = BitConverter.ToInt32(payload, 0);
                Value2 = BitConverter.ToInt32(payload, 4);
                options = BitConverter.ToUInt32(payload, 8);
            }
        }

        internal bool OptionEnabled(int index)
        {
            return index >= 1 && index <= 32 && (options & (1u << (index - 1))) != 0;
        }
    }
}
