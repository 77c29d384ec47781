/*
 * Turns two external sources into plain .NET values. VmixApi fetches the vMix HTTP API XML and
 * keeps each input whose text fields end in .Text, storing the field names without that suffix.
 * XlsxReader opens an .xlsx file as a ZIP archive, loads the shared-string table, finds the first
 * worksheet through the workbook and its relationships part, and turns the sheet's rows into
 * dictionaries keyed by the first populated row. Cells are decoded by their type attribute, and
 * numbers between 0 and 1 become hh:mm:ss strings.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Linq;

namespace ZentaLix.Services
{
    /// <summary>A vMix Title input that has at least one text field ending with <c>.Text</c>.</summary>
    public sealed record VmixTitleInput(string Number, string Title, string Key, List<string> TextNames)
    {
        /// <summary>
        /// Used as display text, e.g. input 3 titled Scoreboard shows "3: Scoreboard".
        /// </summary>
        public override string ToString() => $"{Number}: {Title}";
    }

    /// <summary>Minimal vMix HTTP API client.</summary>
    public static class VmixApi
    {
        /// <summary>GETs <c>http://{ip:port}/api</c> and returns Title inputs with their *.Text fields.</summary>
        public static async Task<List<VmixTitleInput>> GetTitleInputsAsync(string ipAndPort)
        {
            // Network and HTTP errors from GetStringAsync propagate to the caller; ipAndPort is
            // inserted verbatim, so it must carry the port unless that is 80.
            var xml = await HttpClients.VMix.GetStringAsync($"http://{ipAndPort}/api");
            return ParseTitleInputs(xml);
        }

        /// <summary>Parses a vMix API document; Title inputs without any *.Text field are dropped.</summary>
        public static List<VmixTitleInput> ParseTitleInputs(string xml)
        {
            var list = new List<VmixTitleInput>();
            // Malformed XML throws from XDocument.Parse; a missing root or inputs element yields
            // an empty list.
            var doc = XDocument.Parse(xml);
            var inputs = doc.Root?.Element("inputs")?.Elements("input") ?? Enumerable.Empty<XElement>();
            foreach (var input in inputs)
            {
                // The suffix match ignores case and the stripped name keeps its case, e.g.
                // "Headline.Text", "Headline.text" and "Logo.Source" give just ["Headline"]; a
                // bare ".Text" strips to empty and is dropped. Only the text children decide, and
                // no attribute of the input itself is checked.
                var names = input.Elements("text")
                    .Select(t => (string?)t.Attribute("name") ?? "")
                    .Where(n => n.EndsWith(".Text", StringComparison.OrdinalIgnoreCase))
                    .Select(n => n[..^".Text".Length])               // strip the ".Text" suffix
                    .Where(n => n.Length > 0)
                    .Distinct()
                    .ToList();
                if (names.Count == 0)
                    continue;
                // Missing attributes become empty strings, so a record never holds null.
                list.Add(new VmixTitleInput(
                    Number: (string?)input.Attribute("number") ?? "",
                    Title: (string?)input.Attribute("title") ?? "",
                    Key: (string?)input.Attribute("key") ?? "",
                    TextNames: names));
            }
            return list;
        }
    }

    /// <summary>Reads Excel (.xlsx) spreadsheets without any external library — XLSX is just a ZIP of XML parts.</summary>
    public static class XlsxReader
    {
        /// <summary>Reads the first worksheet and returns rows as dictionaries of header name → cell value.</summary>
        public static List<Dictionary<string, string>> ReadRows(string filename)
        {
            // The whole file is copied into memory while opened with ReadWrite and Delete sharing,
            // so a workbook still open elsewhere can be read and the file handle is released
            // before parsing starts.
            using var ms = new MemoryStream();
            using (var fs = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete))
                fs.CopyTo(ms);
            ms.Position = 0;
            using var zip = new ZipArchive(ms, ZipArchiveMode.Read, leaveOpen: false);

            var shared = ReadSharedStrings(zip);
            var sheetEntry = FindFirstSheetEntry(zip);

            if (sheetEntry == null)
                throw new FileNotFoundException("No worksheet found in the workbook.");
            XmlDocument sheetDoc = new XmlDocument();
            using (var s = sheetEntry.Open())
                sheetDoc.Load(s);

            // rows keyed by 1-based row number
            var rows = new SortedDictionary<int, Dictionary<int, string>>();
            // Matching on local-name() ignores the spreadsheet namespace, so no namespace manager
            // is needed.
            var rowNodes = sheetDoc.SelectNodes("//*[local-name()='row']");
            var result = new List<Dictionary<string, string>>();
            if (rowNodes == null)
                return result;
            foreach (XmlElement row in rowNodes)
            {
                // Rows without a valid positive r attribute are skipped because their position is
                // unknown; a repeated row number overwrites the earlier one.
                if (!int.TryParse(row.GetAttribute("r"), out var rowIndex) || rowIndex < 1)
                    continue;
                var cells = new Dictionary<int, string>();
                foreach (XmlNode child in row.ChildNodes)
                {
                    if (child is not XmlElement c || c.LocalName != "c")
                        continue;
                    // Cells are placed by the letters of their own reference, not by their order
                    // in the row; cells without a usable reference are skipped.
                    int col = ColumnIndexFromRef(c.GetAttribute("r"));
                    if (col < 0)
                        continue;
                    string value = CellValue(c, shared);
                    // Empty values are not stored, so a row holding only empty cells is dropped
                    // and its lookups later fall back to empty strings.
                    if (value.Length > 0)
                        cells[col] = value;
                }
                if (cells.Count > 0)
                    rows[rowIndex] = cells;
            }

            if (rows.Count == 0)
                return result;

            // header = first row
            int firstRow = -1, lastRow = -1;
            // SortedDictionary enumerates in ascending key order, so firstRow ends as the smallest
            // populated row number and lastRow as the largest.
            foreach (var kv in rows)
            {
                if (firstRow < 0)
                    firstRow = kv.Key;
                lastRow = kv.Key;
            }
            // Only columns with a header cell are ever output; identical header texts share one
            // key, so just one of those columns' values survives.
            var headerCells = rows[firstRow];

            // Every row number after the header produces a dictionary, gaps included: with the
            // header in row 2 and data in rows 3 and 5, row 4 yields all empty strings.
            for (int r = firstRow + 1; r <= lastRow; r++)
            {
                rows.TryGetValue(r, out var data);
                var dict = new Dictionary<string, string>();
                foreach (var hc in headerCells)
                {
                    string cell = data != null && data.TryGetValue(hc.Key, out var v) ? v : "";
                    dict[hc.Value] = cell;
                }
                result.Add(dict);
            }
            return result;
        }

        private static List<string> ReadSharedStrings(ZipArchive zip)
        {
            var list = new List<string>();
            // Without a shared-string part the list stays empty, and every "s" cell then reads as
            // empty.
            var entry = zip.GetEntry("xl/sharedStrings.xml");
            if (entry == null)
                return list;
            XmlDocument doc = new XmlDocument();
            using (var s = entry.Open())
                doc.Load(s);
            var nodes = doc.SelectNodes("/*[local-name()='sst']/*[local-name()='si']");
            if (nodes == null)
                return list;
            // InnerText joins all runs of an si, so rich text keeps its characters but loses
            // formatting; the list position is the index an "s" cell stores.
            foreach (XmlElement si in nodes)
                list.Add(si.InnerText);
            return list;
        }

        private static ZipArchiveEntry? FindFirstSheetEntry(ZipArchive zip)
        {
            // Try to resolve the first sheet via workbook.xml + its rels file.
            try
            {
                var workbookEntry = zip.GetEntry("xl/workbook.xml");
                var relsEntry = zip.GetEntry("xl/_rels/workbook.xml.rels");
                if (workbookEntry != null && relsEntry != null)
                {
                    XmlDocument wb = new XmlDocument();
                    using (var s = workbookEntry.Open())
                        wb.Load(s);

                    string? relId = null;
                    // Only the first sheet element in workbook order is used; its relationship id
                    // points into the rels part.
                    var sheetElement = wb.SelectSingleNode("//*[local-name()='sheet']") as XmlElement;
                    if (sheetElement != null)
                        relId = sheetElement.GetAttribute("id", "http://schemas.openxmlformats.org/officeDocument/2006/relationships");

                    if (!string.IsNullOrEmpty(relId))
                    {
                        XmlDocument rels = new XmlDocument();
                        using (var s = relsEntry.Open())
                            rels.Load(s);
                        var relNodes = rels.SelectNodes("//*[local-name()='Relationship']");
                        if (relNodes != null)
                        {
                            foreach (XmlElement rel in relNodes)
                            {
                                if (rel.GetAttribute("Id") != relId)
                                    continue;
                                // Targets are normally relative to xl/, e.g.
                                // "worksheets/sheet1.xml" becomes "xl/worksheets/sheet1.xml",
                                // while "/xl/worksheets/sheet1.xml" only loses its leading slash.
                                string target = rel.GetAttribute("Target").Replace('\\', '/').TrimStart('/');
                                if (!target.StartsWith("xl/", StringComparison.OrdinalIgnoreCase))
                                    target = "xl/" + target;
                                var entry = zip.GetEntry(target);
                                if (entry != null)
                                    return entry;
                            }
                        }
                    }
                }
            }
            catch
            {
                // fall through to the default
            }
            // Reached when the lookup fails, throws or matches no entry, and it can still return
            // null.
            return zip.GetEntry("xl/worksheets/sheet1.xml");
        }

        private static string CellValue(XmlElement c, List<string> shared)
        {
            string type = c.GetAttribute("t");
            // Inline strings keep their text in an is child instead of v, and InnerText joins its
            // runs.
            if (type == "inlineStr")
            {
                foreach (XmlNode child in c.ChildNodes)
                {
                    if (child is XmlElement ch && ch.LocalName == "is")
                        return ch.InnerText;
                }
                return "";
            }
            // value lives in a <v> child
            XmlElement? vElem = null;
            foreach (XmlNode child in c.ChildNodes)
            {
                if (child is XmlElement ch && ch.LocalName == "v") { vElem = ch; break; }
            }
            if (vElem == null)
                return "";
            string raw = vElem.InnerText;
            switch (type)
            {
                case "s":
                    // A non-numeric or out-of-range index yields an empty string, which ReadRows
                    // treats as an absent cell.
                    if (int.TryParse(raw, out int idx) && idx >= 0 && idx < shared.Count)
                        return shared[idx];
                    return "";
                case "b":
                    return raw == "1" ? "True" : "False";
                default:
                    // Only cells without a type are parsed as numbers; other types such as str
                    // return the raw text. Invariant culture matches the '.' decimal point in the
                    // stored value.
                    if (string.IsNullOrEmpty(type) && double.TryParse(raw, NumberStyles.Float, CultureInfo.InvariantCulture, out double d))
                    {
                        // Plain number: a pure time fraction when it's a valid day fraction
                        // (e.g. 0.24722... -> "05:56:00"), otherwise a plain integer/float.
                        if (d > 0 && d < 1)
                        {
                            // Any value strictly between 0 and 1 is treated as a time of day, e.g.
                            // 0.5 gives 43200 seconds and "12:00:00", while 1.5 or 0 returns the
                            // raw text.
                            var span = TimeSpan.FromDays(d);
                            // round to whole seconds so the duration isn't off by a fraction of a second
                            span = TimeSpan.FromSeconds(Math.Round(span.TotalSeconds));
                            return span.ToString(@"hh\:mm\:ss");
                        }
                        return raw;
                    }
                    return raw;
            }
        }

        /// <summary>Converts a cell reference like "AD12" (or just the letters part) to a 0-based column index.</summary>
        private static int ColumnIndexFromRef(string cellRef)
        {
            // Example: for "AD12", A gives 1, D gives 1*26+4=30, and the digit 1 stops the loop,
            // so the result is 29.
            if (string.IsNullOrEmpty(cellRef))
                return -1;
            int n = 0;
            bool any = false;
            foreach (char ch in cellRef)
            {
                if (ch >= 'A' && ch <= 'Z') { n = n * 26 + (ch - 'A' + 1); any = true; }
                else if (ch >= 'a' && ch <= 'z') { n = n * 26 + (ch - 'a' + 1); any = true; }
                else break;
            }
            // A reference that starts with a non-letter gives -1, and the cell is skipped.
            return any ? n - 1 : -1;
        }
    }
}
