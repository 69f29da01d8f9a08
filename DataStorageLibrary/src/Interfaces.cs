using System;
using System.Xml;

namespace DataStorageLibrary
{
    /// <summary>
    /// An object kept in a store under its ID, listed through the Ref* texts.
    /// </summary>
    public interface ISavable
    {
        string ID { get; }
        string RefName { get; }
        string RefText1 { get; }
        string RefText2 { get; }
        DateTime RefTimeStamp { get; }
    }

    /// <summary>
    /// An object that writes itself to an XML node and reads itself back.
    /// </summary>
    public interface IXmlObject
    {
        bool XmlLoadingFailed { get; }
        XmlElement CreateXmlNode(XmlDocument xmlDoc, string nodename);
        void LoadFromXmlNode(XmlNode node);
    }

    /// <summary>
    /// An object kept in an XmlFile store.
    /// </summary>
    public interface ISavableXml : ISavable, IXmlObject
    {
    }
}
