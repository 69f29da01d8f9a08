/*
 * A plain data holder for an identifier, a name, two text values and a timestamp, typed as
 * ISavable.
 */
using System;

namespace DataStorageLibrary
{
    /// <summary>
    /// Represents an ItemReference.
    /// </summary>
    public class ItemReference : ISavable
    {
        public string ID { get; set; }
        public string RefName { get; set; }
        public string RefText1 { get; set; }
        public string RefText2 { get; set; }
        public DateTime RefTimeStamp { get; set; }
    }
}
