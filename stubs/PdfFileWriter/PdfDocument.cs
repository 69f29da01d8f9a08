// Stand-in for the PdfFileWriter library (not served): only the types and members the dive log
// calls. Drawing calls are recorded per page in the library's coordinates (user unit, origin at
// the bottom left) and handed to PDFsharp 6.2.4 when the file is created.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using PdfSharp.Drawing;
using PdfSharp.Fonts;

namespace PdfFileWriter
{
    public enum PaperType { Letter }

    public enum UnitOfMeasure { Inch }

    public enum TextJustify { Left, Center, Right }

    public enum TextBoxJustify { Left, FitToWidth }

    public enum PaintOp { CloseStroke }

    public class PdfDocument : IDisposable
    {
        internal readonly List<PdfPage> Pages = new List<PdfPage>();
        internal readonly double ScaleFactor;
        internal readonly double PageWidth;
        internal readonly double PageHeight;
        internal PdfInfo Info;
        private readonly string fileName;

        /// <summary>Writes the content streams uncompressed when set.</summary>
        public bool Debug { get; set; }

        /// <summary>
        /// The paper and unit arguments are not read. The page is always 8.5 by 11 inches, swapped
        /// in landscape, at 72 points per unit. This matches the library's Letter and Inch only
        /// because those are the sole values these enums offer here.
        /// </summary>
        public PdfDocument(PaperType paper, bool landscape, UnitOfMeasure unit, string fileName)
        {
            ScaleFactor = 72.0; // points per inch
            double w = 8.5, h = 11.0; // Letter
            PageWidth = landscape ? h : w;
            PageHeight = landscape ? w : h;
            this.fileName = fileName;
            Fonts.Setup();
        }

        public int PageCount => Pages.Count;

        public PdfPage GetPage(int index) => Pages[index];

        public void CreateFile()
        {
            using (var doc = new PdfSharp.Pdf.PdfDocument())
            {
                doc.Options.CompressContentStreams = !Debug;
                if (Info != null) Info.CopyTo(doc.Info);
                foreach (PdfPage page in Pages)
                {
                    var p = doc.AddPage();
                    p.Width = XUnit.FromPoint(PageWidth * ScaleFactor);
                    p.Height = XUnit.FromPoint(PageHeight * ScaleFactor);
                    using (XGraphics gfx = XGraphics.FromPdfPage(p))
                    {
                        foreach (PdfContents contents in page.Contents)
                            foreach (Action<XGraphics> op in contents.Ops) op(gfx);
                    }
                }
                doc.Save(fileName);
            }
        }

        public void Dispose() => Pages.Clear();

        internal double X(double x) => x * ScaleFactor;

        internal double Y(double y) => (PageHeight - y) * ScaleFactor;
    }

    public class PdfInfo
    {
        private string title, author, keywords, subject;
        private DateTime? creationDate;

        private PdfInfo() { }

        public static PdfInfo CreatePdfInfo(PdfDocument document) => document.Info = new PdfInfo();

        public void Title(string value) => title = value;
        public void Author(string value) => author = value;
        public void Keywords(string value) => keywords = value;
        public void Subject(string value) => subject = value;
        public void CreationDate(DateTime value) => creationDate = value;

        internal void CopyTo(PdfSharp.Pdf.PdfDocumentInformation info)
        {
            if (title != null) info.Title = title;
            if (author != null) info.Author = author;
            if (keywords != null) info.Keywords = keywords;
            if (subject != null) info.Subject = subject;
            if (creationDate.HasValue) info.CreationDate = creationDate.Value;
        }
    }

    public class PdfPage
    {
        internal readonly PdfDocument Document;
        internal readonly List<PdfContents> Contents = new List<PdfContents>();

        public PdfPage(PdfDocument document)
        {
            Document = document;
            document.Pages.Add(this);
        }

        /// <summary>Contents already on the page are not added again.</summary>
        public void AddContents(PdfContents contents)
        {
            if (!Contents.Contains(contents)) Contents.Add(contents);
        }
    }

    public class PdfImage
    {
        internal readonly byte[] Png;

        /// <summary>imageControl: the library's image options; the image is always kept as PNG.</summary>
        public PdfImage(PdfDocument document, Image image, object imageControl)
        {
            using (var ms = new MemoryStream())
            {
                image.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                Png = ms.ToArray();
            }
        }
    }

    public class PdfFont
    {
        internal readonly string FamilyName;
        internal readonly XFontStyleEx Style;
        private readonly Dictionary<double, XFont> sizes = new Dictionary<double, XFont>();

        private PdfFont(string familyName, FontStyle style)
        {
            FamilyName = familyName;
            Style = (style & FontStyle.Bold) != 0
                ? ((style & FontStyle.Italic) != 0 ? XFontStyleEx.BoldItalic : XFontStyleEx.Bold)
                : ((style & FontStyle.Italic) != 0 ? XFontStyleEx.Italic : XFontStyleEx.Regular);
        }

        /// <summary>PDFsharp embeds the used glyphs of every font, so embed is always met.</summary>
        public static PdfFont CreatePdfFont(PdfDocument document, string fontFamilyName, FontStyle style, bool embed)
            => new PdfFont(fontFamilyName, style);

        internal XFont At(double size)
        {
            lock (sizes)
            {
                if (!sizes.TryGetValue(size, out XFont f))
                    sizes[size] = f = new XFont(FamilyName, size, Style);
                return f;
            }
        }

        /// <summary>Width of the text in points.</summary>
        internal double Width(double size, string text) => Fonts.Measure(At(size), text);

        internal double Ascent(double size) { XFont f = At(size); return size * f.Metrics.Ascent / f.Metrics.UnitsPerEm; }

        internal double Descent(double size) { XFont f = At(size); return size * f.Metrics.Descent / f.Metrics.UnitsPerEm; }

        internal double LineSpacing(double size) => At(size).GetHeight();
    }

    /// <summary>
    /// Finds font files: Windows fonts under Windows, otherwise the file fontconfig (fc-match)
    /// gives for the family and style asked.
    /// </summary>
    internal class Fonts : IFontResolver
    {
        private static readonly object sync = new object();
        private static XGraphics measure;
        private readonly Dictionary<string, string> files = new Dictionary<string, string>();

        internal static void Setup()
        {
            lock (sync)
            {
                if (measure != null) return;
                if (Environment.OSVersion.Platform == PlatformID.Win32NT)
                    GlobalFontSettings.UseWindowsFontsUnderWindows = true;
                else if (GlobalFontSettings.FontResolver == null)
                    GlobalFontSettings.FontResolver = new Fonts();
                measure = XGraphics.CreateMeasureContext(new XSize(2000, 2000), XGraphicsUnit.Point, XPageDirection.Downwards);
            }
        }

        internal static double Measure(XFont font, string text)
        {
            lock (sync) return measure.MeasureString(text, font).Width;
        }

        public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
        {
            string pattern = familyName + (isBold ? ":bold" : "") + (isItalic ? ":italic" : "");
            lock (files)
            {
                if (!files.TryGetValue(pattern, out string file))
                {
                    var psi = new System.Diagnostics.ProcessStartInfo("fc-match", "--format=%{file} \"" + pattern + "\"")
                    { UseShellExecute = false, RedirectStandardOutput = true, CreateNoWindow = true };
                    using (var p = System.Diagnostics.Process.Start(psi))
                    {
                        file = p.StandardOutput.ReadToEnd().Trim();
                        p.WaitForExit();
                    }
                    if (!File.Exists(file)) return null;
                    files[pattern] = file;
                }
                return new FontResolverInfo(file);
            }
        }

        public byte[] GetFont(string faceName) => File.ReadAllBytes(faceName);
    }
}
