using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Security.Cryptography;

namespace LicenseLibrary
{
    public class SKeyOption
    {
        public struct KeyOption
        {
            public string Name; //Name written on report
            public int Index;   //Unique integer per key

            internal KeyOption(string name, int index)
            {
                Name = name;
                Index = index;
            }
        }
        public static KeyOption CustomReport1 = new KeyOption("CustomReport1", 1);
        public static KeyOption Sensors_Lorrotro = new KeyOption("Sensors_Lorrotro", 5);
        public static KeyOption Sensors_SatSystems = new KeyOption("Sensors_SatSystems", 6);
        public static KeyOption Sensors_Cygnus = new KeyOption("Sensors_Cygnus", 7);
        public static KeyOption Table_DCIEM = new KeyOption("Table_DCIEM", 9);
        public static KeyOption Table_USN = new KeyOption("Table_USN", 10);
        public static KeyOption Table_McDermott = new KeyOption("Table_McDermott", 11);
        public static KeyOption Table_MT92 = new KeyOption("Table_MT92", 12);
        public static KeyOption Table_Norwegian = new KeyOption("Table_Norwegian", 13);
        public static KeyOption Sensors_GPS = new KeyOption("Sensors_GPS", 25);
        public static KeyOption Sensors_Modbus = new KeyOption("Sensors_Modbus", 26);
        public static KeyOption DrabeTo = new KeyOption("DrabeTo", 27);
    }

    internal class SKeyReader
    {
        private SKey skey;
        private List<SKeyOption.KeyOption> options;
        internal string SerialKey { get { return skey.KeyCode; } }
        internal string DeviceID { get { return skey.Value2.ToString(); } }
        private DateTime _Expiration;

        internal DateTime Expiration { get { return _Expiration; } }

        internal SKeyReader(string key)
        {
            //Load KeyCode if provided:
            skey = new SKey("AxWare");
            if (!string.IsNullOrWhiteSpace(key))
            {
                skey.KeyCode = key.ToUpper();
            }

            //Read in options:
            options = new List<SKeyOption.KeyOption>();
            options.Add(SKeyOption.CustomReport1);      //Adds version 1.5 custom report feature
            options.Add(SKeyOption.Sensors_Lorrotro);     //Lorrotro CO and CO2 sensors (all models)
            options.Add(SKeyOption.Sensors_SatSystems); //SAT Systems O2 sensor and CO2 sensor
            options.Add(SKeyOption.Sensors_Cygnus);     //Cygnus O2 sensor
            options.Add(SKeyOption.Sensors_GPS);        //GPS Location data imported with decompression data
            options.Add(SKeyOption.Sensors_Modbus);     //RSP External Sensor modules
            options.Add(SKeyOption.Table_DCIEM);        //No-stop tables support: DCIEM table model with depth defined depth adjustment based on the number of repetitive dives
            options.Add(SKeyOption.Table_USN);          //No-stop tables support: USN table with 50 foot depth and 5 foot or 10 foot stop rounding
            options.Add(SKeyOption.Table_McDermott);    //No-stop tables support: CIS -based table with depth interpolation
            options.Add(SKeyOption.Table_MT92);         //No-stop tables support: Buhlmann-derived MT92 table
            options.Add(SKeyOption.Table_Norwegian);    //No-stop tables support: Buhlmann-derived Norwegian Navy table
            options.Add(SKeyOption.DrabeTo);             //Dive Data Management System version 3 export out of AxWare version 1.6.93
            try
            {
                string g = skey.Value1.ToString();
                if (g.Length > 7)
                {
                    string exp = g.Substring(0, 4) + "-" + g.Substring(4, 2) + "-" + g.Substring(6, 2);
                    _Expiration = DateTime.ParseExact(exp, "yyyy-MM-dd", DateTimeFormatInfo.InvariantInfo);
                }
            }
            catch (Exception)
            {
                _Expiration = DateTime.MinValue;
            }
        }

        internal void GetLicenseOptions(ref List<LicenseOption> licenseoptions)
        {
            if (licenseoptions != null)
            {
                foreach (SKeyOption.KeyOption m in options)
                {
                    licenseoptions.Add(new LicenseOption(m.Name, skey.OptionEnabled(m.Index), Expiration));
                }
            }
        }
    }
}
