// Part of the Word stand-in (see Word.cs): a document's file, a .docx (or .dotx) written and read with the Open XML SDK.
// It keeps what the stand-in's documents hold that a file carries plainly: the paragraphs' text and the custom XML parts;
// formatting, bookmarks, fields, tables and shapes are not written.
using System;
using System.IO;
using System.Linq;
using DocumentFormat.OpenXml;
using Microsoft.Office.Core;
using DocumentFormat.OpenXml.Packaging;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Microsoft.Office.Interop.Word
{
    static class DocumentFile
    {
        public static void Write(Document document, string path)
        {
            var type = path.EndsWith(".dotx", StringComparison.OrdinalIgnoreCase) ? WordprocessingDocumentType.Template : WordprocessingDocumentType.Document;
            var stream = new MemoryStream();
            using (var package = WordprocessingDocument.Create(stream, type))
            {
                var main = package.AddMainDocumentPart();
                var paragraphs = document.main.Text.TrimEnd('\r').Split('\r')
                    .Select(text => new W.Paragraph(new W.Run(new W.Text(text) { Space = SpaceProcessingModeValues.Preserve })));
                main.Document = new W.Document(new W.Body(paragraphs));
                foreach (CustomXMLPart part in document.CustomXMLParts)
                    using (var writer = new StreamWriter(main.AddCustomXmlPart(CustomXmlPartType.CustomXml).GetStream(FileMode.Create)))
                        writer.Write(part.XML);
            }
            File.WriteAllBytes(path, stream.ToArray());
        }

        public static void Read(Document document, string path)
        {
            if (!File.Exists(path)) throw new System.Runtime.InteropServices.COMException("Sorry, we couldn't find your file: " + path);
            using (var stream = new MemoryStream(File.ReadAllBytes(path)))
            using (var package = WordprocessingDocument.Open(stream, false))
            {
                var main = package.MainDocumentPart;
                document.main.Text = string.Concat(main.Document.Body.Elements<W.Paragraph>().Select(paragraph => paragraph.InnerText + "\r"));
                if (document.main.Text.Length == 0) document.main.Text = "\r";
                foreach (var part in main.CustomXmlParts)
                    using (var reader = new StreamReader(part.GetStream()))
                        document.CustomXMLParts.Add(reader.ReadToEnd());
            }
        }
    }
}
