// Stand-in for the PdfFileWriter library (not served): page contents and text boxes, drawn with
// PDFsharp 6.2.4 when the document file is created.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text.RegularExpressions;
using PdfSharp.Drawing;

namespace PdfFileWriter
{
    public class PdfContents
    {
        internal readonly List<Action<XGraphics>> Ops = new List<Action<XGraphics>>();
        private readonly PdfDocument doc;
        private readonly Stack<State> saved = new Stack<State>();
        private State state = new State { LineWidth = 1.0 / 72.0, Stroke = Color.Black };

        private struct State
        {
            public double Tx, Ty, LineWidth;
            public Color Stroke;
        }

        /// <summary>The contents are added to the page at once.</summary>
        public PdfContents(PdfPage page)
        {
            doc = page.Document;
            page.AddContents(this);
        }

        public void SaveGraphicsState() => saved.Push(state);

        public void RestoreGraphicsState() => state = saved.Pop();

        public void Translate(double x, double y)
        {
            state.Tx += x;
            state.Ty += y;
        }

        public void SetLineWidth(double width) => state.LineWidth = width;

        public void SetColorStroking(Color color) => state.Stroke = color;

        private XPen Pen() => new XPen(XColor.FromArgb(state.Stroke.ToArgb()), state.LineWidth * doc.ScaleFactor);

        public void DrawLine(double x1, double y1, double x2, double y2)
        {
            XPen pen = Pen();
            double ax = doc.X(state.Tx + x1), ay = doc.Y(state.Ty + y1), bx = doc.X(state.Tx + x2), by = doc.Y(state.Ty + y2);
            Ops.Add(g => g.DrawLine(pen, ax, ay, bx, by));
        }

        /// <summary>
        /// The PdfFileWriter library draws, fills or both as op says; this stub ignores op and only
        /// strokes the outline with the current pen, so a rectangle meant to be filled shows just
        /// its border.
        /// </summary>
        public void DrawRectangle(double x, double y, double width, double height, PaintOp op)
        {
            XPen pen = Pen();
            XRect r = Rect(x, y, width, height);
            Ops.Add(g => g.DrawRectangle(pen, r));
        }

        public void DrawImage(PdfImage image, double x, double y, double width, double height)
        {
            XRect r = Rect(x, y, width, height);
            byte[] png = image.Png;
            Ops.Add(g => g.DrawImage(XImage.FromStream(new MemoryStream(png)), r));
        }

        private XRect Rect(double x, double y, double width, double height)
            => new XRect(new XPoint(doc.X(state.Tx + x), doc.Y(state.Ty + y)), new XPoint(doc.X(state.Tx + x + width), doc.Y(state.Ty + y + height)));

        /// <summary>Draws one line of text with its baseline at posY; returns its width.</summary>
        public double DrawText(PdfFont font, double fontSize, double posX, double posY, TextJustify justify, string text)
        {
            if (string.IsNullOrEmpty(text)) return 0;
            XFont f = font.At(fontSize);
            XStringFormat format = justify == TextJustify.Center ? XStringFormats.BaseLineCenter
                : justify == TextJustify.Right ? XStringFormats.BaseLineRight : XStringFormats.BaseLineLeft;
            XPoint p = new XPoint(doc.X(state.Tx + posX), doc.Y(state.Ty + posY));
            Ops.Add(g => g.DrawString(text, f, XBrushes.Black, p, format));
            return font.Width(fontSize, text) / doc.ScaleFactor;
        }

        public int DrawText(double posX, ref double posYTop, double posYBottom, int lineNo, TextBox box, PdfPage page = null)
            => DrawText(posX, ref posYTop, posYBottom, lineNo, 0, 0, TextBoxJustify.Left, box, page);

        /// <summary>
        /// Draws the box's lines from lineNo on while they fit above posYBottom, moves posYTop
        /// down past each line drawn and returns the number of the first line not drawn.
        /// </summary>
        public int DrawText(double posX, ref double posYTop, double posYBottom, int lineNo, double lineExtraSpace, double paragraphExtraSpace, TextBoxJustify justify, TextBox box, PdfPage page = null)
        {
            // The page argument is ignored in this stub, while PdfFileWriter uses it for
            // annotations in the box, such as web links; this stub draws plain text only.
            double s = doc.ScaleFactor;
            List<TextBox.Line> lines = box.Lines;
            for (; lineNo < lines.Count; lineNo++)
            {
                TextBox.Line line = lines[lineNo];
                if (line.IsEmpty && lineNo == lines.Count - 1) { lineNo++; break; }
                if (posYTop - line.Height / s < posYBottom - 1e-9) break;
                double baseY = doc.Y(state.Ty + posYTop - line.Ascent / s);
                double x = doc.X(state.Tx + posX) + line.Indent;
                double gap = 0;
                bool fit = justify == TextBoxJustify.FitToWidth && !line.EndOfParagraph && lineNo < lines.Count - 1 && line.Gaps > 0;
                if (fit) gap = (box.Width * s - line.Indent - line.NaturalWidth) / line.Gaps;
                foreach (TextBox.Run run in line.Runs)
                {
                    XFont f = run.Font.At(run.Size);
                    if (!fit)
                    {
                        double rx = x;
                        string t = run.Text;
                        Ops.Add(g => g.DrawString(t, f, XBrushes.Black, new XPoint(rx, baseY), XStringFormats.BaseLineLeft));
                        x += run.Font.Width(run.Size, run.Text);
                        continue;
                    }
                    foreach (Match m in Regex.Matches(run.Text, @"(\S*)(\s*)"))
                    {
                        if (m.Length == 0) continue;
                        double wx = x;
                        string word = m.Groups[1].Value;
                        if (word.Length > 0) Ops.Add(g => g.DrawString(word, f, XBrushes.Black, new XPoint(wx, baseY), XStringFormats.BaseLineLeft));
                        x += run.Font.Width(run.Size, word);
                        if (m.Groups[2].Length > 0) x += run.Font.Width(run.Size, m.Groups[2].Value) + gap * m.Groups[2].Length;
                    }
                }
                posYTop -= line.Height / s + lineExtraSpace + (line.EndOfParagraph ? paragraphExtraSpace : 0);
            }
            return lineNo;
        }
    }

    /// <summary>
    /// Text broken into lines of at most Width (user unit). A newline ends a paragraph. A word
    /// longer than the room left is split when the line is filled less than lineBreakFactor.
    /// </summary>
    public class TextBox
    {
        internal readonly double Width;
        private readonly double firstLineIndent;
        private readonly double lineBreakFactor;
        internal readonly List<Line> Lines = new List<Line>();
        private const double Scale = 72.0;

        internal class Run
        {
            public PdfFont Font;
            public double Size;
            public string Text;
        }

        internal class Line
        {
            public readonly List<Run> Runs = new List<Run>();
            public double Indent, Width, Ascent, Height;
            public bool EndOfParagraph;
            public bool IsEmpty => Runs.Count == 0 && !EndOfParagraph;

            /// <summary>Width without the trailing spaces.</summary>
            public double NaturalWidth
            {
                get
                {
                    double w = 0;
                    for (int i = 0; i < Runs.Count; i++)
                    {
                        Run r = Runs[i];
                        w += r.Font.Width(r.Size, i == Runs.Count - 1 ? r.Text.TrimEnd() : r.Text);
                    }
                    return w;
                }
            }

            public int Gaps
            {
                get
                {
                    int n = 0;
                    for (int i = 0; i < Runs.Count; i++)
                    {
                        string t = i == Runs.Count - 1 ? Runs[i].Text.TrimEnd() : Runs[i].Text;
                        foreach (char c in t) if (c == ' ') n++;
                    }
                    return n;
                }
            }
        }

        public TextBox(double boxWidth, double firstLineIndent = 0, double lineBreakFactor = 0.5)
        {
            Width = boxWidth;
            this.firstLineIndent = firstLineIndent;
            this.lineBreakFactor = lineBreakFactor;
            NewLine(true);
        }

        /// <summary>Height of all lines (user unit).</summary>
        public double BoxHeight
        {
            get
            {
                double h = 0;
                foreach (Line l in Lines) if (!l.IsEmpty) h += l.Height;
                return h / Scale;
            }
        }

        private Line Current => Lines[Lines.Count - 1];

        private void NewLine(bool paragraphStart)
            => Lines.Add(new Line { Indent = paragraphStart ? firstLineIndent * Scale : 0 });

        public void AddText(PdfFont font, double fontSize, string text)
        {
            if (text == null) return;
            string[] paragraphs = text.Replace("\r", "").Split('\n');
            for (int i = 0; i < paragraphs.Length; i++)
            {
                foreach (Match m in Regex.Matches(paragraphs[i], @"\S+\s*|\s+"))
                    AddToken(font, fontSize, m.Value);
                if (i < paragraphs.Length - 1)
                {
                    Line l = Current;
                    l.EndOfParagraph = true;
                    Measure(l, font, fontSize);
                    NewLine(true);
                }
            }
        }

        private void AddToken(PdfFont font, double size, string token)
        {
            double room = Width * Scale;
            while (token.Length > 0)
            {
                Line l = Current;
                double avail = room - l.Indent - l.Width;
                if (font.Width(size, token.TrimEnd()) <= avail)
                {
                    Append(l, font, size, token);
                    return;
                }
                if (l.Runs.Count > 0 && l.Width >= lineBreakFactor * (room - l.Indent))
                {
                    NewLine(false);
                    continue;
                }
                // split the token: as many characters as fit, at least one
                int n = 1;
                while (n < token.Length && font.Width(size, token.Substring(0, n + 1)) <= avail) n++;
                Append(l, font, size, token.Substring(0, n));
                token = token.Substring(n);
                NewLine(false);
            }
        }

        private static void Append(Line l, PdfFont font, double size, string text)
        {
            Run last = l.Runs.Count > 0 ? l.Runs[l.Runs.Count - 1] : null;
            if (last != null && last.Font == font && last.Size == size) last.Text += text;
            else l.Runs.Add(new Run { Font = font, Size = size, Text = text });
            l.Width += font.Width(size, text);
            Measure(l, font, size);
        }

        private static void Measure(Line l, PdfFont font, double size)
        {
            l.Ascent = Math.Max(l.Ascent, font.Ascent(size));
            l.Height = Math.Max(l.Height, font.LineSpacing(size));
        }
    }
}
