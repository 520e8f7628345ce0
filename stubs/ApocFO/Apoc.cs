// Stand-in for the Chive Apoc XSL-FO engine (Chive.Apoc), which cannot be had here. Only the members the
// Service Report calls. XslTransformer runs the XSL-FO stylesheet; ApocDriver.Render writes the text of
// each fo:block as lines on A4 pages with PDFsharp (no layout beyond that: a plain PDF writer).
using System;
using System.IO;
using System.Xml;
using System.Xml.Xsl;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using Chive.Apoc.Render;
using Chive.Apoc.Render.Pdf;

namespace Chive.Apoc
{
    public static class XslTransformer
    {
        /// <summary>Transforms the XML file with the stylesheet and returns the XSL-FO text.</summary>
        public static string Transform(string xmlFile, string xslFile)
        {
            XslCompiledTransform xslt = new XslCompiledTransform();
            xslt.Load(xslFile);
            using (StringWriter sw = new StringWriter())
            {
                xslt.Transform(xmlFile, null, sw);
                return sw.ToString();
            }
        }
    }

    public class ApocDriver
    {
        private const string FoNamespace = "http://www.w3.org/1999/XSL/Format";

        public static string ProductKey { get; set; }
        public RendererEngine Renderer { get; set; }
        public PdfRendererOptions Options { get; set; }

        public static ApocDriver Make() { return new ApocDriver(); }

        /// <summary>Writes the blocks of the XSL-FO document as a PDF to the stream (the stream stays open).</summary>
        public void Render(string xslfo, Stream output)
        {
            if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new SystemFontResolver();
            XmlDocument fo = new XmlDocument();
            fo.LoadXml(xslfo);
            XmlNamespaceManager ns = new XmlNamespaceManager(fo.NameTable);
            ns.AddNamespace("fo", FoNamespace);

            PdfDocument doc = new PdfDocument();
            XFont font = new XFont(SystemFontResolver.Family, 10);
            XFont bold = new XFont(SystemFontResolver.Family, 12, XFontStyleEx.Bold);
            PdfPage page = null;
            XGraphics gfx = null;
            double y = 0, margin = 40;
            foreach (XmlElement block in fo.SelectNodes("//fo:block[not(fo:block)]", ns))
            {
                string line = block.InnerText.Trim();
                XFont f = block.GetAttribute("font-weight") == "bold" ? bold : font;
                if (line.Length == 0) continue;
                foreach (string part in Wrap(line, 85))
                {
                    if (page == null || y > page.Height.Point - margin)
                    {
                        gfx?.Dispose();
                        page = doc.AddPage();
                        gfx = XGraphics.FromPdfPage(page);
                        y = margin;
                    }
                    gfx.DrawString(part, f, XBrushes.Black, new XPoint(margin, y));
                    y += f.Size * 1.5;
                }
            }
            if (page == null) doc.AddPage();
            gfx?.Dispose();
            doc.Save(output, false);
        }

        private static System.Collections.Generic.IEnumerable<string> Wrap(string text, int width)
        {
            for (int i = 0; i < text.Length; i += width) yield return text.Substring(i, Math.Min(width, text.Length - i));
        }
    }

    /// <summary>Serves the DejaVu Sans font of the system to PDFsharp, which finds no fonts by itself off Windows.</summary>
    internal class SystemFontResolver : IFontResolver
    {
        public const string Family = "DejaVu Sans";
        private const string Folder = "/usr/share/fonts/truetype/dejavu/";

        public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
        {
            return new FontResolverInfo(isBold ? "DejaVuSans-Bold" : "DejaVuSans");
        }

        public byte[] GetFont(string faceName)
        {
            return File.ReadAllBytes(Folder + faceName + ".ttf");
        }
    }
}

namespace Chive.Apoc.Render
{
    public enum RendererEngine { PDF }
}

namespace Chive.Apoc.Render.Pdf
{
    public enum FontType { Embed, Link, Subset }

    public class PdfRendererOptions
    {
        public FontType FontType { get; set; }
    }
}
