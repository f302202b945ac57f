using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Packaging;
using System.Linq;
using System.Security;
using System.Threading.Tasks;
using LorviLin.ContentRepository.FilteringModel;
using LorviLin.ContentRepository.Tombstone.Services;
using Xunit;

namespace LorviLin.Tests.Tombstone
{
    /// <summary>
    /// A content source that is a folder holding a schema file and a data file, in CSV or XLSX.
    /// </summary>
    public class FileConnectorTests
    {
        private static readonly string[][] Schema =
        {
            new[] { "Name", "FriendlyName", "Type", "IsFilterable", "IsRequired", "IsEditable" },
            new[] { "Title", "Title", "Text", "True", "True", "False" },
            new[] { "Sector", "Sector", "ConstrainedText", "True", "False", "False" },
            new[] { "Amount", "Amount", "Double", "True", "False", "False" },
        };

        private static readonly string[][] Data =
        {
            new[] { "Id", "LastModificationDate", "Title", "Sector", "Amount" },
            new[] { "1", "2024-01-01", "Alpha deal", "Bank", "10" },
            new[] { "2", "2024-01-02", "Beta deal", "Energy", "30" },
            new[] { "3", "2024-01-03", "Gamma deal", "Bank", "20" },
        };

        private static IContentProviderReadServiceWithTemplates Source(string folder)
        {
            return ContentProviderFactory.CreateFromContentSource(new ContentSource { Url = folder }).Build(false, null);
        }

        private static async Task<List<string>> TitlesAsync(IContentProviderReadServiceWithTemplates source, List<IFilter> filters, string searchString)
        {
            return (await source.GetContentResultsAsync(filters, searchString)).Results.Select(t => (string)t.Metadata["Title"]).ToList();
        }

        private static async Task ListsAndSearchesAsync(IContentProviderReadServiceWithTemplates source)
        {
            Assert.Equal(new[] { "Title", "Sector", "Amount" }, (await source.GetOrderedFieldsAsync()).Select(f => f.Name));
            Assert.Equal(new[] { "Alpha deal", "Beta deal", "Gamma deal" }, await TitlesAsync(source, null, null));
            Assert.Equal(new[] { "Beta deal" }, await TitlesAsync(source, null, "beta"));

            var sector = (await source.GetOrderedFiltersAsync(null)).Single(f => f.Field.Name == "Sector");
            sector.FilteredValues = new FilteredValues(new List<string> { "Bank" });
            Assert.Equal(new[] { "Alpha deal", "Gamma deal" }, await TitlesAsync(source, new List<IFilter> { sector }, null));
        }

        [Fact]
        public async Task ListsAndSearchesAFolderOfCsvFiles()
        {
            var folder = TombstoneTestDatabases.NewFolder();
            File.WriteAllLines(Path.Combine(folder, "Schema.csv"), Schema.Select(row => string.Join(",", row)));
            File.WriteAllLines(Path.Combine(folder, "Data.csv"), Data.Select(row => string.Join(",", row)));
            await ListsAndSearchesAsync(Source(folder));
        }

        [Fact]
        public async Task ListsAndSearchesAFolderOfXlsxFiles()
        {
            var folder = TombstoneTestDatabases.NewFolder();
            WriteXlsx(Path.Combine(folder, "Schema.xlsx"), Schema);
            WriteXlsx(Path.Combine(folder, "Data.xlsx"), Data);
            await ListsAndSearchesAsync(Source(folder));
        }

        [Fact]
        public async Task RefusesAnEmptySchema()
        {
            var folder = TombstoneTestDatabases.NewFolder();
            File.WriteAllLines(Path.Combine(folder, "Schema.csv"), new[] { string.Join(",", Schema[0]) });
            File.WriteAllLines(Path.Combine(folder, "Data.csv"), Data.Select(row => string.Join(",", row)));
            await Assert.ThrowsAsync<ContentProviderException>(() => Source(folder).GetContentResultsAsync(null, null));
        }

        /// <summary>
        /// The smallest workbook Excel reads: one sheet of inline strings.
        /// </summary>
        private static void WriteXlsx(string path, string[][] rows)
        {
            const string main = "http://schemas.openxmlformats.org/spreadsheetml/2006/main";
            const string relationships = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";
            using (var package = Package.Open(path, FileMode.Create))
            {
                var workbook = package.CreatePart(new Uri("/xl/workbook.xml", UriKind.Relative), "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml");
                package.CreateRelationship(workbook.Uri, TargetMode.Internal, relationships + "/officeDocument");
                var sheet = package.CreatePart(new Uri("/xl/worksheets/sheet1.xml", UriKind.Relative), "application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml");
                var sheetRelationship = workbook.CreateRelationship(new Uri("worksheets/sheet1.xml", UriKind.Relative), TargetMode.Internal, relationships + "/worksheet");
                Write(workbook, $"<workbook xmlns=\"{main}\" xmlns:r=\"{relationships}\"><sheets><sheet name=\"Sheet1\" sheetId=\"1\" r:id=\"{sheetRelationship.Id}\"/></sheets></workbook>");
                var cells = rows.Select(row => "<row>" + string.Concat(row.Select(value => $"<c t=\"inlineStr\"><is><t>{SecurityElement.Escape(value)}</t></is></c>")) + "</row>");
                Write(sheet, $"<worksheet xmlns=\"{main}\"><sheetData>{string.Concat(cells)}</sheetData></worksheet>");
            }
        }

        private static void Write(PackagePart part, string xml)
        {
            using (var writer = new StreamWriter(part.GetStream()))
            {
                writer.Write(xml);
            }
        }
    }
}
