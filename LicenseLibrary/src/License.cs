using System;
using System.Collections.Generic;
using System.Linq;

namespace LicenseLibrary
{
    /// <summary>
    /// An option of a licence as the licence page lists it.
    /// </summary>
    public class LicenseOption
    {
        public string Name { get; }
        public bool OptionActive { get; }
        public DateTime Expiration { get; }

        public LicenseOption(string name, bool active, DateTime expiration)
        {
            Name = name;
            OptionActive = active;
            Expiration = expiration;
        }
    }

    /// <summary>
    /// A serial key read by SKeyReader: its expiration and options.
    /// </summary>
    public class License
    {
        private readonly List<LicenseOption> options = new List<LicenseOption>();

        public License(string key)
        {
            SKeyReader reader = new SKeyReader(key);
            SerialKey = reader.SerialKey;
            ExpirationDate = reader.Expiration;
            reader.GetLicenseOptions(ref options);
        }

        public string SerialKey { get; }
        public DateTime ExpirationDate { get; }
        public IEnumerable<LicenseOption> Options => options;

        /// <summary>
        /// A key that did not verify has no expiration.
        /// </summary>
        public bool IsValid => ExpirationDate > DateTime.MinValue;
        public int DaysLeft => IsValid ? (ExpirationDate.Date - DateTime.Today).Days : 0;
        public bool IsExpired => !IsValid || DaysLeft < 0;

        internal bool Unlocks(SKeyOption.KeyOption option)
        {
            return !IsExpired && options.Any(o => o.Name == option.Name && o.OptionActive);
        }
    }

    public enum LicenseResult
    {
        AddedSuccessfully,
        KeyExisting,
        KeyInvalid,
        Expired
    }

    /// <summary>
    /// The licences the program holds. Every LM_Unlocked_* answers False unless a stored, valid,
    /// unexpired key enables that option.
    /// </summary>
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class LicenseModule
    {
        public static List<License> LM_StoredLicenses { get; } = new List<License>();

        /// <summary>
        /// Reads the key and stores it when it is valid, new and not expired.
        /// </summary>
        public static LicenseResult LM_AddLicense(string key)
        {
            License l = new License(key);
            if (!l.IsValid) return LicenseResult.KeyInvalid;
            if (l.IsExpired) return LicenseResult.Expired;
            if (LM_StoredLicenses.Any(s => s.SerialKey == l.SerialKey)) return LicenseResult.KeyExisting;
            LM_StoredLicenses.Add(l);
            return LicenseResult.AddedSuccessfully;
        }

        /// <summary>
        /// Takes the keys stored in the settings as they are, expired ones too, so that saving the
        /// settings writes them all back.
        /// </summary>
        public static void LM_LoadLicenses(IEnumerable<string> keys)
        {
            LM_StoredLicenses.Clear();
            foreach (string k in keys)
            {
                LM_StoredLicenses.Add(new License(k));
            }
        }

        public static bool LM_RemoveLicense(License license) => LM_StoredLicenses.Remove(license);

        private static bool Unlocked(SKeyOption.KeyOption option) => LM_StoredLicenses.Any(l => l.Unlocks(option));

        public static bool LM_Unlocked_CustomReport1 => Unlocked(SKeyOption.CustomReport1);
        public static bool LM_Unlocked_Lorrotro => Unlocked(SKeyOption.Sensors_Lorrotro);
        public static bool LM_Unlocked_SatSystems => Unlocked(SKeyOption.Sensors_SatSystems);
        public static bool LM_Unlocked_Cygnus => Unlocked(SKeyOption.Sensors_Cygnus);
        public static bool LM_Unlocked_GPS => Unlocked(SKeyOption.Sensors_GPS);
        public static bool LM_Unlocked_Modbus => Unlocked(SKeyOption.Sensors_Modbus);
        public static bool LM_Unlocked_DCIEM => Unlocked(SKeyOption.Table_DCIEM);
        public static bool LM_Unlocked_USN => Unlocked(SKeyOption.Table_USN);
        public static bool LM_Unlocked_McDermott => Unlocked(SKeyOption.Table_McDermott);
        public static bool LM_Unlocked_MT92 => Unlocked(SKeyOption.Table_MT92);
        public static bool LM_Unlocked_Norwegian => Unlocked(SKeyOption.Table_Norwegian);
    }
}
