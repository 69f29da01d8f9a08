using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Text;

namespace LicenseLibrary.Encryption
{
    internal class Utils
    {
        private const string cBase32Alphabet = "ABCDEFGHIJKLMNOPQRSTUVWXYZ234567";
        private const string cBase32Pad = "=";

        //  define converter functions:
        internal static string ToBase32String(byte[] Data, bool IncludePadding = true)
        {
            string returnValue = "";
            List<long> encoder = new List<long>();
            //  "x" is the track position within input byte array
            int x = 0;
            while (x < Data.Length)
            {
                //  "chunker" is the calculation holder for each Base32 character
                long chunker = 0;
                int charHolder = 0;
                //  while tracker has not reached the end of byte array, and we have less than 5 bytes in read
                while (x < Data.Length & charHolder < 5)
                {
                    //  push the existing data one byte to the left
                    chunker <<= 8;
                    //  add the next byte into the empty space
                    chunker = checked(chunker + Data[x]);
                    x = checked(x + 1);
                    charHolder = checked(charHolder + 1);
                }
                //  check if padding was used (data was not divisible into 5-byte chunks)
                for (int i = 0; i < checked(5 - charHolder); i = checked(i + 1))
                {
                    //  push the characters one byte to the left
                    chunker <<= 8;
                }
                encoder.Add(chunker);
            }
            foreach (long n in encoder)
            {
                for (int y = 0; y <= 7; y = checked(y + 1))
                {
                    //  evaluate the 5 bites then push them to the left (divide by power of 2)
                    returnValue += Conversions.ToString(cBase32Alphabet[checked((int)(n >> (7 - y) * 5 & 31L))]);
                }
            }

            //  calculate whether padding was used
            int bytesUsed = (int)Math.Ceiling(checked(unchecked(Data.Length % 5) * 8 / 5.0));


            //  remove padding if output bytestream was short
            returnValue = returnValue.Substring(0, checked(returnValue.Length - checked(8 - bytesUsed)));

            //  add padding (base32 bytestreams must be divisible by 8 bytes)
            if (IncludePadding)
            {
                returnValue += new string('=', checked(8 - bytesUsed));
            }

            return returnValue;
        }

        #region " Base 32 "
        internal static byte[] FromBase32String(string Data)
        {
            //  inbound base32 string must be valid (ends with = padded to an 8-byte boundary)
            List<byte> returnValue = new List<byte>();
            List<long> decoder = new List<long>();
            int x;

            //  remove padding
            Data = Data.TrimEnd('=');

            //  parse through the string
            int z = 0;
            while (z < Data.Length)
            {
                //  "chunker" is the calculation holder for each Base32 character
                long chunker = 0;
                int charHolder = 0;
                //  while tracker has not reached the end of byte array, and we have less than 8 bytes in read
                while (z < Data.Length & charHolder < 8)
                {
                    //  push the existing data one byte to the left
                    chunker <<= 5;
                    //  add the next byte into the empty space
                    chunker |= cBase32Alphabet.IndexOf(Data[z]);
                    z = checked(z + 1);
                    charHolder = checked(charHolder + 1);
                }
                //  check if padding was used (data was not divisible into 5-byte chunks)
                for (int i = 0; i < checked(8 - charHolder); i = checked(i + 1))
                {
                    //  push the characters one byte to the left
                    chunker <<= 5;
                }
                decoder.Add(chunker);

            }
            foreach (long n in decoder)
            {
                for (x = 0; x <= 4; x = checked(x + 1))
                {
                    //  evaluate the characters then push them to the left (divide by power of 2)
                    returnValue.Add(checked((byte)(n >> (4 - x) * 8 & 255L)));
                }
            }

            //  remove the padding bytes
            x = 4;
            returnValue.RemoveRange(checked(returnValue.Count - x), x);

            return returnValue.ToArray();
        }
        #endregion

        #region " Hex "

        internal static string ToHex(byte[] ba)
        {
            if ((ba == null) || (ba.Length == 0))
            {
                return "";
            }

            StringBuilder hex = new StringBuilder();
            foreach (byte b in ba)
            {
                hex.Append($"{b:X2}");
            }
            return hex.ToString();
        }

        internal static byte[] FromHex(string hexEncoded)
        {
            if ((hexEncoded == null) || (hexEncoded.Length == 0))
            {
                return null;
            }

            try
            {
                int lo = Convert.ToInt32(hexEncoded.Length / 2.0);
                byte[] temp = new byte[checked(lo - 1 + 1)];
                int num = checked(lo - 1);
                for (int i = 0; i <= num; i = checked(i + 1))
                {
                    temp[i] = Convert.ToByte(hexEncoded.Substring(checked(i * 2), 2), 16);
                }
                return temp;
            }
            catch (Exception ex)
            {
                throw new FormatException("The provided string does not appear to be Hex encoded:" + Environment.NewLine + hexEncoded + Environment.NewLine, ex);
            }
        }



        #endregion

    }
}
