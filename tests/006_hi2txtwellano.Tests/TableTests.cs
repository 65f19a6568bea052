/*
 * Loads an OutputTable and its column fields from an inline description, then checks the row order
 * that getSortedIterationOrder produces from column data held as named series lists. LoadTable
 * registers each column child under its id, so table[id] finds it, and all fields share one format
 * dictionary.
 */
using System.Collections.Generic;
using System.Xml;
using hi2txt.wellano.hi2txt.model;
using hi2txt.wellano.hi2txt.model.format;
using Xunit;

namespace hi2txt.Tests {
    public class TableTests {
        static OutputTable LoadTable(string tableText) {
            XmlDocument document = new XmlDocument();
            document.LoadXml("<hi2txt>" + tableText + "</hi2txt>");
            XmlNode root = document.DocumentElement;
            XmlNode tableXml = root.SelectSingleNode("table");
            IDictionary<string, Format> formats = new Dictionary<string, Format>();
            OutputTable table = new OutputTable().loadDescription(tableXml, formats, root);
            // Every child node of the table becomes a field, so the table XML must hold only
            // column elements.
            foreach (XmlNode column in tableXml.ChildNodes) {
                OutputField field = new OutputField().loadDescription(column, formats, root);
                table.Add(field.getId(), field);
            }
            return table;
        }

        [Fact]
        public void TableSortsDescendingWithIndexColumn() {
            OutputTable table = LoadTable("<table id='scores' sort='score' sort-order='desc'>"
                + "<column id='rank' src='index' format='+1'/><column id='score'/><column id='name'/></table>");
            var series = new Dictionary<string, IList<object>> {
                { "score", new List<object> { "100", "300", "200" } },
                { "name", new List<object> { "AAA", "BBB", "CCC" } },
            };

            // order[i] is the source row shown at output position i; descending by score gives 1,
            // 2, 0, that is 300 BBB, 200 CCC, 100 AAA.
            int[] order = table.getSortedIterationOrder(series);
            var lines = new List<string>();
            for (int i = 0; i < order.Length; i++) {
                // rank uses src='index' with format +1, so it shows position i + 1 rather than the
                // source row order[i].
                lines.Add(OutputField.getValue(table["rank"], series, i, order[i], null) + " "
                    + OutputField.getValue(table["score"], series, i, order[i], null) + " "
                    + OutputField.getValue(table["name"], series, i, order[i], null));
            }

            Assert.Equal(new[] { "1 300 BBB", "2 200 CCC", "3 100 AAA" }, lines);
        }

        [Fact]
        public void ScriptSortFormatOrdersWithoutDataSeries() {
            // The sort format negates each score before comparing, so with no sort-order given the
            // scores come out as 300, 200, 100.
            OutputTable table = LoadTable("<table id='scores' sort='score' sort-format='script:result=INPUT*-1'><column id='score'/></table>");

            int[] order = table.getSortedIterationOrder(new Dictionary<string, IList<object>> { { "score", new List<object> { "100", "300", "200" } } });

            // Those are rows 1, 2, 0 of the input series.
            Assert.Equal(new[] { 1, 2, 0 }, order);
        }
    }
}
