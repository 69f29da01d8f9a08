// Stand-in for the WPFLocalizeExtension library (not served by NuGet): only what the program's XAML names.
// {Core:Loc key} reads the key from the .resx named by ResxLocalizationProvider.DefaultAssembly/DefaultDictionary
// on the root element (e.g. assembly DrabeTo, dictionary String -> resource DrabeTo.String).
using System;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Windows;
using System.Windows.Markup;
using System.Xaml;

[assembly: XmlnsDefinition("http://wpflocalizeextension.codeplex.com", "WPFLocalizeExtension.Engine")]
[assembly: XmlnsDefinition("http://wpflocalizeextension.codeplex.com", "WPFLocalizeExtension.Providers")]
[assembly: XmlnsDefinition("http://wpflocalizeextension.codeplex.com", "WPFLocalizeExtension.Extensions")]

namespace WPFLocalizeExtension.Engine
{
    public static class LocalizeDictionary
    {
        /// <summary>
        /// In this stub the value is only stored. Unlike in the library, a design culture has no
        /// effect on the text shown.
        /// </summary>
        public static readonly DependencyProperty DesignCultureProperty = DependencyProperty.RegisterAttached(
            "DesignCulture", typeof(string), typeof(LocalizeDictionary), new PropertyMetadata(null));
        public static string GetDesignCulture(DependencyObject o) { return (string)o.GetValue(DesignCultureProperty); }
        public static void SetDesignCulture(DependencyObject o, string value) { o.SetValue(DesignCultureProperty, value); }
    }
}

namespace WPFLocalizeExtension.Providers
{
    public static class ResxLocalizationProvider
    {
        public static readonly DependencyProperty DefaultAssemblyProperty = DependencyProperty.RegisterAttached(
            "DefaultAssembly", typeof(string), typeof(ResxLocalizationProvider), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.Inherits));
        public static readonly DependencyProperty DefaultDictionaryProperty = DependencyProperty.RegisterAttached(
            "DefaultDictionary", typeof(string), typeof(ResxLocalizationProvider), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.Inherits));
        public static string GetDefaultAssembly(DependencyObject o) { return (string)o.GetValue(DefaultAssemblyProperty); }
        public static void SetDefaultAssembly(DependencyObject o, string value) { o.SetValue(DefaultAssemblyProperty, value); }
        public static string GetDefaultDictionary(DependencyObject o) { return (string)o.GetValue(DefaultDictionaryProperty); }
        public static void SetDefaultDictionary(DependencyObject o, string value) { o.SetValue(DefaultDictionaryProperty, value); }

        /// <summary>Reads key from the resource "assembly.dictionary" of the named assembly; the key itself when not found.</summary>
        public static string GetString(string assembly, string dictionary, string key)
        {
            var asm = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == assembly);
            if (asm == null || dictionary == null) return key;
            try
            {
                var value = new ResourceManager(assembly + "." + dictionary, asm).GetString(key);
                return value ?? key;
            }
            catch (MissingManifestResourceException) { return key; }
        }
    }
}

namespace WPFLocalizeExtension.Extensions
{
    [MarkupExtensionReturnType(typeof(object))]
    public class LocExtension : MarkupExtension
    {
        public LocExtension() { }
        public LocExtension(string key) { Key = key; }

        [ConstructorArgument("key")]
        public string Key { get; set; }

        /// <summary>
        /// The string is looked up once, when the XAML loads, and returned as it is, so unlike the
        /// library's extension it does not follow later culture changes. A key written as
        /// assembly:dictionary:key is not split but looked up whole.
        /// </summary>
        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            var root = (serviceProvider.GetService(typeof(IRootObjectProvider)) as IRootObjectProvider)?.RootObject as DependencyObject;
            if (root == null) return Key;
            return Providers.ResxLocalizationProvider.GetString(
                Providers.ResxLocalizationProvider.GetDefaultAssembly(root),
                Providers.ResxLocalizationProvider.GetDefaultDictionary(root), Key);
        }
    }
}
