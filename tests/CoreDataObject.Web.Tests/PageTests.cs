/*
 * Drives the example site's web-form pages over HTTP. A User session gets and posts forms, and the
 * tests read the HTML it returns and check the example_part table directly through Site.Rows. Each
 * test takes a fresh key from Site.Key() and deletes its rows in a finally block, so a failed
 * assertion leaves nothing behind. The last test injects a probe script into a served page and
 * runs it in Chromium to exercise the client-side checkData() check.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using Xunit;

namespace CoreDataObject.Web.Tests
{
    /// <summary>The jobs of 001's web-form classes, through the example site's pages.</summary>
    [Collection("site")]
    public class PageTests
    {
        readonly Site site;
        public PageTests(Site site) { this.site = site; }

        /// <summary>The grid row of that part: its "選擇" button's name, then the cell texts.</summary>
        static string[] GridRow(string html, string key)
        {
            // Each table row is matched lazily, with Singleline so a row may span lines. The span
            // texts are the cells, and a row counts only when its first cell equals the key, which
            // also skips the header row. For a row of key, Bolt and 5 the result is the row's
            // first name attribute (its select button) followed by key, "Bolt" and "5". The method
            // returns null when no row matches, which the delete step relies on.
            foreach (Match tr in Regex.Matches(html, "<tr>(.*?)</tr>", RegexOptions.Singleline))
            {
                var cells = Regex.Matches(tr.Value, "<span[^>]*>([^<]*)</span>").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();
                if (cells.Length > 0 && cells[0] == key)
                    return new[] { Regex.Match(tr.Value, "name=\"([^\"]+)\"").Groups[1].Value }.Concat(cells).ToArray();
            }
            return null;
        }

        [Fact]
        public void DataGridPageListsAddsEditsAndDeletesRows()
        {
            string key = Site.Key();
            var user = new User(site);
            try
            {
                user.Get("Parts.aspx");
                // The grid's columns and captions come from FieldLayout.xml; the detail labels too.
                Assert.Contains("<td>&nbsp;</td><td><span>料號</span></td><td><span>品名</span></td><td><span>數量</span></td>", user.Html);
                Assert.Contains("<span id=\"labelpart_name\">品名</span>", user.Html);

                // Posting a button's name with its caption is how a web form identifies the
                // clicked button, here the add button.
                user.Post("Parts.aspx", "TextBoxColpart_no", key, "TextBoxColpart_name", "Bolt", "TextBoxColqty", "5", "btnNew", "新增");
                string[] row = GridRow(user.Html, key);
                Assert.Equal(new[] { key, "Bolt", "5" }, row.Skip(1));

                // Posting the row's button name with its caption selects that row, which fills the
                // detail text boxes checked next.
                user.Post("Parts.aspx", row[0], "選擇");
                Assert.Equal("Bolt", user.Text("TextBoxColpart_name"));
                user.Post("Parts.aspx", "TextBoxColpart_no", key, "TextBoxColpart_name", "Bolt M6", "TextBoxColqty", "9", "btnUpdate", "存檔");
                Assert.Equal(new[] { key, "Bolt M6", "9" }, GridRow(user.Html, key).Skip(1));
                // The database is read directly, with $1 as its positional parameter, so the check
                // does not depend on what the page shows.
                var saved = Site.Rows("SELECT part_name, qty FROM example_part WHERE part_no = $1", key).Rows[0];
                Assert.Equal("Bolt M6", saved["part_name"]);
                Assert.Equal(9, saved["qty"]);

                user.Post("Parts.aspx", "TextBoxColpart_no", key, "TextBoxColpart_name", "Bolt M6", "TextBoxColqty", "9", "btnDelete", "刪除");
                Assert.Null(GridRow(user.Html, key));
                Assert.Equal(0, Site.Rows("SELECT 1 FROM example_part WHERE part_no = $1", key).Rows.Count);
            }
            finally { Site.Rows("DELETE FROM example_part WHERE part_no = $1", key); }
        }

        [Fact]
        public void FormViewPageEditsAndSavesOneRecord()
        {
            string key = Site.Key();
            Site.Rows("INSERT INTO example_part (part_no, part_name, qty) VALUES ($1, 'Nut', 7)", key);
            try
            {
                var user = new User(site);
                user.Get("PartForm.aspx");
                // Setting __EVENTTARGET to ddlPart imitates the drop-down's auto-postback script,
                // so the server raises its change event. The fvPart$ fields are the form view's
                // posted names, while the script test below uses the fvPart_ client ids.
                user.Post("PartForm.aspx", "__EVENTTARGET", "ddlPart", "ddlPart", key);   // the drop-down's auto postback
                Assert.Equal(key, user.Text("fvPart$part_no"));
                Assert.Equal("Nut", user.Text("fvPart$part_name"));

                user.Post("PartForm.aspx", "ddlPart", key, "fvPart$part_no", key, "fvPart$part_name", "Hex nut", "fvPart$qty", "12", "btnSave", "存檔");
                var saved = Site.Rows("SELECT part_name, qty FROM example_part WHERE part_no = $1", key).Rows[0];
                Assert.Equal("Hex nut", saved["part_name"]);
                Assert.Equal(12, saved["qty"]);
            }
            finally { Site.Rows("DELETE FROM example_part WHERE part_no = $1", key); }
        }

        [Fact]
        public void DropDownListIsFilledFromTheTable()
        {
            string key = Site.Key();
            // Two keys sharing one prefix are inserted. The test expects the A option directly
            // before the B option.
            Site.Rows("INSERT INTO example_part (part_no, part_name, qty) VALUES ($1, 'Washer', 1), ($2, 'Spring', 2)", key + "A", key + "B");
            try
            {
                string html = new User(site).Get("PartForm.aspx");
                var options = Regex.Matches(Regex.Match(html, "<select name=\"ddlPart\".*?</select>", RegexOptions.Singleline).Value,
                    "<option(?: selected=\"selected\")? value=\"([^\"]*)\">([^<]*)</option>").Cast<Match>()
                    .Select(m => m.Groups[1].Value + "=" + m.Groups[2].Value).ToList();
                Assert.Equal("=", options[0]);   // the blank first choice
                int a = options.IndexOf(key + "A=Washer");
                // Index 0 is the blank choice, so the A option must come after it.
                Assert.True(a > 0);
                Assert.Equal(key + "B=Spring", options[a + 1]);
            }
            finally { Site.Rows("DELETE FROM example_part WHERE part_no LIKE $1", key + "%"); }
        }

        /// <summary>
        /// The checkData() script each page's checker emits, run in headless Chromium on the page as served:
        /// the mandatory part_name empty, one character too long, then as long as allowed.
        /// WebBasedDataChecker allows the column's length, WebBasedEnhancedDataChecker half of it.
        /// </summary>
        [Theory]
        [InlineData("Parts.aspx", "TextBoxColpart_no", "TextBoxColpart_name", 40, "part_name 欄位不可以空白", "part_name 欄位過長(最大40)")]
        [InlineData("PartForm.aspx", "fvPart_part_no", "fvPart_part_name", 20, "part_name 欄位不可空白", "part_name 欄位過長(最大20)")]
        public void CheckDataScriptRejectsEmptyMandatoryFieldAndTooLongValue(string page, string keyId, string nameId, int limit,
                                                                          string emptyAlert, string tooLongAlert)
        {
            string html = new User(site).Get(page);
            // The probe replaces alert with a collector, fills the key field with K1 so that only
            // the name check can fail, then calls checkData three times. Each result is recorded
            // as "ok message", with an empty message when no alert was raised, and the three
            // results are written into the title as JSON. For a limit of 40 the tries are empty,
            // 41 and 40 characters.
            string probe = "var said=[];window.alert=function(m){said.push(m);};" +
                "function tryName(v){document.getElementById('" + keyId + "').value='K1';document.getElementById('" + nameId + "').value=v;" +
                "var ok=checkData();return ok+' '+(said.shift()||'');}" +
                "document.title=JSON.stringify([tryName(''),tryName('x'.repeat(" + (limit + 1) + ")),tryName('x'.repeat(" + limit + "))]);";
            // A GUID keeps each run's temporary page file apart from others.
            string file = Path.Combine(Path.GetTempPath(), "coredataobject-web-" + Guid.NewGuid().ToString("N") + ".html");
            File.WriteAllText(file, html.Replace("</body>", "<script>" + probe + "</script></body>"));
            try
            {
                string dom = Chromium.Run("--dump-dom", "file://" + file);
                // The dumped title is HTML-decoded first, because the JSON quotes may arrive
                // escaped.
                string title = WebUtility.HtmlDecode(Regex.Match(dom, "<title>(.*?)</title>", RegexOptions.Singleline).Groups[1].Value);
                string[] said = Regex.Matches(title, "\"([^\"]*)\"").Cast<Match>().Select(m => m.Groups[1].Value).ToArray();
                Assert.Equal(3, said.Length);
                Assert.Equal("false " + emptyAlert, said[0]);
                // Only the start of the too-long alert is fixed, so any text after it is not
                // checked.
                Assert.StartsWith("false " + tooLongAlert, said[1]);
                Assert.Equal("true ", said[2]);
            }
            finally { File.Delete(file); }
        }
    }
}
