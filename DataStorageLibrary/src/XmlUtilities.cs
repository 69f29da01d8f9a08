/*
 * Converts values to invariant text for child elements and parses child elements back into typed
 * values. AppendChild creates the element under parent and fills its text through ToText. Every
 * LoadElement_* reads through Find, which tries a list of element names in order, so one value can
 * be read under any of several names. Parsing uses TryParse, so a missing element, an empty one or
 * bad text yields the caller's default instead of an exception.
 */
using System;
using System.Globalization;
using System.Xml;

namespace DataStorageLibrary
{
    /// <summary>
    /// Writes values as child elements and reads them back with a default when an element is
    /// missing or unreadable. Numbers and dates are written culture-invariant.
    /// </summary>
    public static class XmlUtilities
    {
        /// <summary>
        /// One overload for every value type, so that enum arguments are not ambiguous in VB.
        /// Enums are written by name, Nothing as an empty element.
        /// </summary>
        public static XmlElement AppendChild(XmlDocument doc, XmlNode parent, object value, string name)
        {
            XmlElement el = doc.CreateElement(name);
            el.InnerText = ToText(value);
            parent.AppendChild(el);
            return el;
        }

        /// <summary>
        /// Case order matters here. DateTime uses the round-trip "o" form, so LoadElement_Date with
        /// RoundtripKind restores both the ticks and the Kind. Double and float use "R", so the
        /// parsed number equals the written one.
        /// </summary>
        private static string ToText(object value)
        {
            switch (value)
            {
                case null: return string.Empty;
                case DateTime d: return d.ToString("o", CultureInfo.InvariantCulture);
                case double x: return x.ToString("R", CultureInfo.InvariantCulture);
                case float f: return f.ToString("R", CultureInfo.InvariantCulture);
                // Written in lowercase; bool.TryParse ignores case, so LoadElement_Boolean reads
                // it back.
                case bool b: return b ? "true" : "false";
                // Enums implement IFormattable, so they are excluded here and fall to the default
                // branch, which writes the member name. Integers and decimals get invariant
                // digits.
                case IFormattable v when !(value is Enum): return v.ToString(null, CultureInfo.InvariantCulture);
                default: return value.ToString();
            }
        }

        /// <summary>
        /// The first name whose child element exists wins, even when its text is empty. For names
        /// {"A","B"} with only B present, the result is B's text. A null node or names list gives
        /// null, which every loader turns into its default.
        /// </summary>
        private static string Find(XmlNode node, string[] names)
        {
            if (node == null || names == null) return null;
            foreach (string name in names)
            {
                // Empty entries are skipped so that a names array with gaps still works.
                if (string.IsNullOrEmpty(name)) continue;
                XmlNode child = node[name];
                if (child != null) return child.InnerText;
            }
            return null;
        }

        public static string LoadElement_String(XmlNode node, string name, string defaultvalue = null)
            => LoadElement_String(node, new[] { name }, defaultvalue);

        public static string LoadElement_String(XmlNode node, string[] names, string defaultvalue = null)
            => Find(node, names) ?? defaultvalue;

        public static DateTime LoadElement_Date(XmlNode node, string name, DateTime defaultvalue = default)
            => LoadElement_Date(node, new[] { name }, defaultvalue);

        /// <summary>
        /// RoundtripKind keeps the Utc or Local kind that the "o" text carries; text without an
        /// offset comes back as Unspecified.
        /// </summary>
        public static DateTime LoadElement_Date(XmlNode node, string[] names, DateTime defaultvalue = default)
            => DateTime.TryParse(Find(node, names), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, out DateTime d) ? d : defaultvalue;

        public static double LoadElement_Double(XmlNode node, string name, double defaultvalue = 0)
            => LoadElement_Double(node, new[] { name }, defaultvalue);

        /// <summary>
        /// NumberStyles.Float accepts a sign, a decimal point, an exponent and surrounding spaces,
        /// but not thousands separators.
        /// </summary>
        public static double LoadElement_Double(XmlNode node, string[] names, double defaultvalue = 0)
            => double.TryParse(Find(node, names), NumberStyles.Float, CultureInfo.InvariantCulture, out double d) ? d : defaultvalue;

        public static bool LoadElement_Boolean(XmlNode node, string name, bool defaultvalue = false)
            => LoadElement_Boolean(node, new[] { name }, defaultvalue);

        /// <summary>
        /// Trimmed first, so an element holding " true " still counts; any other text gives the
        /// default.
        /// </summary>
        public static bool LoadElement_Boolean(XmlNode node, string[] names, bool defaultvalue = false)
            => bool.TryParse(Find(node, names)?.Trim(), out bool b) ? b : defaultvalue;

        public static int LoadElement_Integer(XmlNode node, string name, int defaultvalue = 0)
            => int.TryParse(Find(node, new[] { name }), NumberStyles.Integer, CultureInfo.InvariantCulture, out int i) ? i : defaultvalue;

        /// <summary>
        /// A value outside 0 to 255, such as 300, fails to parse and returns the default rather
        /// than wrapping.
        /// </summary>
        public static byte LoadElement_Byte(XmlNode node, string name, byte defaultvalue = 0)
            => byte.TryParse(Find(node, new[] { name }), NumberStyles.Integer, CultureInfo.InvariantCulture, out byte b) ? b : defaultvalue;

        /// <summary>
        /// Only these single-name loaders exist for int, byte and ulong; there is no multi-name
        /// form.
        /// </summary>
        public static ulong LoadElement_ULong(XmlNode node, string name, ulong defaultvalue = 0)
            => ulong.TryParse(Find(node, new[] { name }), NumberStyles.Integer, CultureInfo.InvariantCulture, out ulong u) ? u : defaultvalue;

        /// <summary>
        /// Takes the enum's name or its number.
        /// </summary>
        public static T LoadElement_Enum<T>(XmlNode node, string name, T defaultvalue = default) where T : struct
            => Enum.TryParse(Find(node, new[] { name })?.Trim(), out T e) ? e : defaultvalue;
    }
}
