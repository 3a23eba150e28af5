/*
 * Integration tests for the strip-map handler, run against a live database. A disposable Material
 * inserts a substrate map and a wafer map as zipped byte blobs and registers both components in
 * the equipment material state table. All of its keys come from a random per-instance id. Each
 * test first expands those blobs into the two map-state tables through the handler. It then drives
 * archive and re-expansion, upload verification, or attach updates, and reads the tables back
 * through the parameterized Sql and Table helpers. Disposal deletes the rows under both component
 * numbers from every table the tests write.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using iMESException;
using iMESStripMapHandler;
using velvaNex.DataBase;
using velvaNex.Settings;
using Xunit;

/// <summary>
/// Die-attach material of one test, with keys of its own: a substrate S (positions X 1..2, Y 1, sub-chips 1..2)
/// and a wafer WL-01 (dies (10,20) and (11,20) good with bin 1, (12,20) failed with bin 7), both with their
/// zipped maps in tbl_BReciveMTLBasis and loaded on the equipment (tblWIPEQPMTLState_Comp).
/// </summary>
public sealed class Material : IDisposable
{
    /// <summary>
    /// Read once from application settings and shared by every helper, so all tests in the class
    /// use one database.
    /// </summary>
    public static readonly string DbType = new AppSettings().GetDataBaseType();
    /// <summary>
    /// Static initialisers run in textual order, so DbType is already set when the connection
    /// string is looked up for it.
    /// </summary>
    public static readonly string Conn = new AppSettings().GetConnectionString(DbType);

    /// <summary>
    /// A fixed prefix plus six upper-cased hex characters of a fresh GUID; every key below is built
    /// from it, so rows of different instances don't collide. For example, Id "M5A1B2C3" gives
    /// substrate "SM5A1B2C3" and wafer "WLM5A1B2C3-01".
    /// </summary>
    public readonly string Id = "M5" + Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper();
    public string Substrate => "S" + Id;
    public string SubstrateLot => "SL" + Id;
    public string WaferLot => "WL" + Id;
    public string Wafer => WaferLot + "-01";
    public string Lot => "LOT" + Id;
    public string Equipment => "EQ" + Id;

    public Material()
    {
        // Two X positions times two sub-chips give four substrate records, all at Y 1, passed and
        // not yet attached; the first test expects exactly four rows after expansion.
        var substrate = new List<byte>();
        foreach (int x in new[] { 1, 2 })
            foreach (int sub in new[] { 1, 2 })
                substrate.AddRange(modStripMap.GenerateSubstrateSubChipByteArray(x, 1, sub, modStripMap.ChipStatus.Pass, modStripMap.AttachStatus.NotYet));
        // Three dies in row Y 20, none attached yet: two pass with bin 1 and one fails with bin 7.
        var wafer = new List<byte>();
        wafer.AddRange(modStripMap.GenerateWaferDieByteArray(10, 20, 1, modStripMap.BinResult.Pass, modStripMap.AttachStatus.NotYet));
        wafer.AddRange(modStripMap.GenerateWaferDieByteArray(11, 20, 1, modStripMap.BinResult.Pass, modStripMap.AttachStatus.NotYet));
        // The failed die is the one the verify test uses for the must-be-good refusal; after
        // expansion it is expected with BinNo -1 and Result 1 rather than bin 7.
        wafer.AddRange(modStripMap.GenerateWaferDieByteArray(12, 20, 7, modStripMap.BinResult.Fail, modStripMap.AttachStatus.NotYet));
        // One statement serves both materials. The category p4 is 1 for the substrate and 2 for
        // the wafer, while SubstrateSubIndex is fixed at 2 in both rows. Placeholders are bound by
        // the names p0, p1, ... that Sql assigns.
        const string add = "Insert Into tbl_BReciveMTLBasis (MaterialNo, MaterialLotNo, ComponentNo, WaferIdText, AssemblyMTLCategory, SubstrateSubIndex, MAPContent) " +
                           "Values (:p0, :p1, :p2, :p3, :p4, 2, :p5)";
        // The substrate gets an empty WaferIdText; the wafer gets "W#01", which verify later
        // returns in its WaferIdText column.
        Sql(add, "MS", SubstrateLot, Substrate, "", 1, Zip(substrate.ToArray()));
        Sql(add, "MW", WaferLot, Wafer, "W#01", 2, Zip(wafer.ToArray()));
        // Each component is recorded only by material lot and component number.
        Sql("Insert Into tblWIPEQPMTLState_Comp (MaterialLotNo, ComponentNo) Values (:p0, :p1)", SubstrateLot, Substrate);
        Sql("Insert Into tblWIPEQPMTLState_Comp (MaterialLotNo, ComponentNo) Values (:p0, :p1)", WaferLot, Wafer);
    }

    public void Dispose()
    {
        // Deletes by component number only, so rows of other instances stay; the map-state tables
        // are cleared too because Expand and the attach updates write there.
        Sql("Delete From tbl_BReciveMTLBasis Where ComponentNo In (:p0, :p1)", Substrate, Wafer);
        Sql("Delete From tblWIPEQPMTLState_Comp Where ComponentNo In (:p0, :p1)", Substrate, Wafer);
        Sql("Delete From tbl_BSubStrateMAPState Where ComponentNo = :p0", Substrate);
        Sql("Delete From tbl_BInklessMAPState Where ComponentNo = :p0", Wafer);
    }

    /// <summary>Both maps expanded into tbl_BSubStrateMAPState and tbl_BInklessMAPState.</summary>
    public void Expand(clsStripMapHandler handler)
    {
        // One dictionary collects the statements of both expansions. The index is passed by ref,
        // so the wafer expansion continues numbering after the substrate's. A single array-binding
        // call then runs the whole batch.
        var sqls = new Dictionary<uint, _SQLContent>();
        uint index = 1;
        handler.ExpandSubStrateMAPState("MS", SubstrateLot, Substrate, ref sqls, ref index);
        handler.ExpandInklessMAPState("MW", WaferLot, Wafer, ref sqls, ref index);
        iMESSql.ExecuteSQLNoneQuery_ArrayBinding(DbType, Conn, sqls);
    }

    /// <summary>The uploaded die-attach file: header, summary of substrate 1 with <paramref name="attachQty"/>, raw rows.</summary>
    public DataSet Upload(string lot, int attachQty, params string[] raw)
    {
        // Builds the CSV in the shape the handler parses: three header lines padded with two
        // commas, a summary for sub-index 1 of the substrate with the given AttachQty, and the raw
        // rows. Each raw row gets the substrate id and sub-index 1 prepended, and "WL" is replaced
        // by this instance's wafer lot. So "1,2,WL,1,11,20" becomes row 1, column 2, this wafer
        // lot, wafer id 1, die (11,20).
        string csv = "LotNo: " + lot + ",,\r\nEquipmentNo: " + Equipment + ",,\r\nSubstrateQty: 1,,\r\n" +
                     "[Summary Data]\r\nSubStrateId,SubstrateSubIndex,AttachQty\r\n" + Substrate + ",1," + attachQty + "\r\n\r\n" +
                     "[Raw Data]\r\nSubStrateId,SubstrateSubIndex,Row,Column,WaferLot,WaferId,WaferCoordinateX,WaferCoordinateY\r\n" +
                     string.Join("\r\n", raw.Select(r => Substrate + ",1," + r.Replace("WL", WaferLot))) + "\r\n";
        // The file reaches the handler zipped, in the first row of a byte-array column named
        // FileContent, the same zip form as the stored maps.
        var dt = new DataTable();
        dt.Columns.Add("FileContent", typeof(byte[]));
        // Cast to object so the byte array goes in as the single cell value of the row.
        dt.Rows.Add((object)Zip(Encoding.Default.GetBytes(csv)));
        var ds = new DataSet();
        ds.Tables.Add(dt);
        return ds;
    }

    /// <summary>
    /// Wraps content as the one entry "TEMP.txt" of an in-memory zip archive.
    /// </summary>
    public static byte[] Zip(byte[] content)
    {
        using (var ms = new MemoryStream())
        {
            using (var zip = new Ionic.Zip.ZipOutputStream(ms))
            {
                zip.PutNextEntry("TEMP.txt");
                zip.Write(content, 0, content.Length);
            }
            // Read only after the zip stream's disposal has completed the archive in ms;
            // MemoryStream.ToArray still works if that disposal also closed the memory stream.
            return ms.ToArray();
        }
    }

    /// <summary>
    /// Each value is named p0, p1, ... by its position to match the :pN placeholders, and the
    /// statement runs without returning rows.
    /// </summary>
    public static void Sql(string statement, params object[] values) =>
        iMESSql.ExecuteSQLNoneQuery_Parameter(DbType, Conn, statement, values.Select((v, i) => new clsDbParameter("p" + i, v)).ToList());

    public static DataTable Table(string statement, params object[] values)
    {
        var dt = new DataTable();
        IDbConnection cnn = iMESSql.CreateConnection(Conn);
        // The connection is opened for this one query and closed in finally, so a failing query
        // doesn't leave it open.
        try { iMESSql.ExecuteSQLQuery_Adapter(statement, dt, values.Select((v, i) => new clsDbParameter("p" + i, v)).ToList(), cnn); }
        finally { iMESSql.CloseConnection(cnn); }
        return dt;
    }
}

/// <summary>
/// Each test builds and expands its own Material inside a using block, so no test depends on rows
/// left by another.
/// </summary>
public class StripMapTests
{
    /// <summary>
    /// Reads a column as strings, so numeric columns can be compared with string arrays whatever
    /// the database returns.
    /// </summary>
    private static string[] Column(DataTable dt, string name) => dt.AsEnumerable().Select(r => r[name].ToString()).ToArray();

    [Fact]
    public void Maps_are_expanded_from_their_blobs_archived_and_expanded_again_from_the_archive()
    {
        using (var m = new Material())
        {
            var handler = new clsStripMapHandler();
            m.Expand(handler);
            Assert.Equal(4, Material.Table("Select * From tbl_BSubStrateMAPState Where ComponentNo = :p0", m.Substrate).Rows.Count);
            const string dies = "Select CoordinateX, BinNo, Result From tbl_BInklessMAPState Where ComponentNo = :p0 Order By CoordinateX";
            DataTable expanded = Material.Table(dies, m.Wafer);
            Assert.Equal(new[] { "10", "11", "12" }, Column(expanded, "CoordinateX"));
            // The good dies keep bin 1 with Result 0; the failed die is stored as bin -1 with
            // Result 1.
            Assert.Equal(new[] { "1", "1", "-1" }, Column(expanded, "BinNo"));
            Assert.Equal(new[] { "0", "0", "1" }, Column(expanded, "Result"));

            var sqls = new Dictionary<uint, _SQLContent>();
            uint index = 1;
            // Archiving removes the wafer's die rows and leaves a byte array in MAPRelationContent
            // of its basis row. The next expansion must rebuild the same dies from it.
            handler.ArchiveInklessMAPState("MW", m.WaferLot, m.Wafer, ref sqls, ref index);
            iMESSql.ExecuteSQLNoneQuery_ArrayBinding(Material.DbType, Material.Conn, sqls);
            Assert.Empty(Material.Table(dies, m.Wafer).Rows);
            Assert.IsType<byte[]>(Material.Table("Select MAPRelationContent From tbl_BReciveMTLBasis Where ComponentNo = :p0", m.Wafer).Rows[0][0]);

            // A fresh dictionary and index, because the old dictionary still holds the archive
            // statements.
            sqls = new Dictionary<uint, _SQLContent>();
            index = 1;
            handler.ExpandInklessMAPState("MW", m.WaferLot, m.Wafer, ref sqls, ref index);
            iMESSql.ExecuteSQLNoneQuery_ArrayBinding(Material.DbType, Material.Conn, sqls);
            DataTable again = Material.Table(dies, m.Wafer);
            // Only coordinates and bins are compared with the first expansion; Result is not
            // checked again.
            Assert.Equal(Column(expanded, "CoordinateX"), Column(again, "CoordinateX"));
            Assert.Equal(Column(expanded, "BinNo"), Column(again, "BinNo"));
        }
    }

    [Fact]
    public void An_upload_is_verified_and_each_malformed_one_is_refused_with_its_reason()
    {
        using (var m = new Material())
        {
            var handler = new clsStripMapHandler();
            m.Expand(handler);

            // Mode 1 is a first attach, as the third test shows. Two raw rows for the two good
            // dies give two result rows, filled in with the substrate lot, the die's bin and the
            // wafer id text.
            DataTable dt = handler.ExecuteDieAttachVerify(m.Lot, m.Equipment, 1, m.Upload(m.Lot, 2, "1,1,WL,1,10,20", "1,2,WL,1,11,20"), 0);
            Assert.Equal(2, dt.Rows.Count);
            Assert.Equal(new[] { m.SubstrateLot, m.SubstrateLot }, Column(dt, "SubstrateMaterialLotNo"));
            Assert.Equal(new[] { "1", "1" }, Column(dt, "BinNo"));
            Assert.Equal(new[] { "W#01", "W#01" }, Column(dt, "WaferIdText"));

            // Every refusal must be a MESException with the expected code, and its message must
            // contain the reason marker.
            void Refused(string code, string reason, DataSet upload)
            {
                var ex = Assert.Throws<MESException>(() => handler.ExecuteDieAttachVerify(m.Lot, m.Equipment, 1, upload, 0));
                Assert.Equal(code, ex.ErrorCode);
                Assert.Contains(reason, ex.Message);
            }
            // The header lot differs from the lot passed to verify.
            Refused("0000-203065", "[%IMPORT LOTNO ERROR%]", m.Upload("OTHER", 1, "1,1,WL,1,10,20"));
            // The summary claims 3 attached against two raw rows.
            Refused("0000-200060", "[%AttachQty%]:3", m.Upload(m.Lot, 3, "1,1,WL,1,10,20", "1,2,WL,1,11,20"));
            // Die (12,20) is the failed die.
            Refused("0000-203065", "Die[%MUST BE GOOD%]", m.Upload(m.Lot, 1, "1,1,WL,1,12,20"));
            // Column 5 does not exist, because the substrate has only X 1 and 2.
            Refused("0000-203065", "[%Coordinate is not exist%]", m.Upload(m.Lot, 1, "1,5,WL,1,10,20"));
            // The same wafer die appears twice and is reported with its X coordinate.
            Refused("0000-200004", "[%WaferCoordinateX%]: 10", m.Upload(m.Lot, 2, "1,1,WL,1,10,20", "1,2,WL,1,10,20"));
        }
    }

    [Fact]
    public void A_verified_upload_is_applied_to_states_and_maps_and_a_correction_is_applied_as_a_revision()
    {
        using (var m = new Material())
        {
            var handler = new clsStripMapHandler();
            m.Expand(handler);
            DataSet upload = m.Upload(m.Lot, 2, "1,1,WL,1,10,20", "1,2,WL,1,11,20");
            // Verify's result table feeds the update directly, and "tester" becomes the attach
            // user.
            handler.Exe_DieAttachInfo_UPD(m.Lot, "LG", m.Equipment, "tester", handler.ExecuteDieAttachVerify(m.Lot, m.Equipment, 1, upload, 0));

            // Position X 1, sub-index 1 comes from raw row "1,1,...,10,20", so it records die
            // (10,20) of this wafer lot with bin 1.
            DataRow position = Material.Table("Select * From tbl_BSubStrateMAPState Where ComponentNo = :p0 And CoordinateX = '1' And SubstrateSubIndex = '1'", m.Substrate).Rows[0];
            Assert.Equal(m.Lot, position["AttachLotNo"]);
            Assert.Equal(m.WaferLot, position["FromWaferLot"]);
            Assert.Equal("10", position["FromCoordinateX"]);
            Assert.Equal("1", position["FromWaferBinNo"]);
            Assert.Equal("tester", position["AttachUserNo"]);
            // The reverse link: die (11,20) records the substrate and X 2 taken from the raw row's
            // column 2.
            DataRow die = Material.Table("Select * From tbl_BInklessMAPState Where ComponentNo = :p0 And CoordinateX = '11'", m.Wafer).Rows[0];
            Assert.Equal(m.Substrate, die["SubstrateComponentNo"]);
            Assert.Equal("2", die["SubstrateCoordinateX"]);
            // Dies 10 and 11 are attached and the failed die 12 is not.
            Assert.Equal(new[] { "1", "1", "0" }, Column(handler.ShowMAPContentToDtInkless("MW", m.WaferLot, m.Wafer), "ATTACHSTATUS"));
            // The join method takes a table of substrate component numbers and returns text
            // containing the wafer bin of each attached die.
            var substrates = new DataTable();
            substrates.Columns.Add("ComponentNo");
            substrates.Rows.Add(m.Substrate);
            Assert.Contains("<BINNO>1</BINNO>", handler.LoadSubStrateMAPStatejoinWaferBinNo(substrates));

            // The same file again as a first attach: the positions are taken. As a correction it is a revision.
            var ex = Assert.Throws<MESException>(() => handler.ExecuteDieAttachVerify(m.Lot, m.Equipment, 1, upload, 0));
            Assert.Contains("[%ATTACH IS EXIST%]", ex.Message);
            // Mode 2 accepts the same file. The update records "reviser" in Reviser and leaves the
            // first AttachUserNo in place.
            handler.Exe_DieAttachInfo_UPD(m.Lot, "LG", m.Equipment, "reviser", handler.ExecuteDieAttachVerify(m.Lot, m.Equipment, 2, upload, 0));
            position = Material.Table("Select * From tbl_BSubStrateMAPState Where ComponentNo = :p0 And CoordinateX = '1' And SubstrateSubIndex = '1'", m.Substrate).Rows[0];
            Assert.Equal("reviser", position["Reviser"]);
            Assert.Equal("tester", position["AttachUserNo"]);
        }
    }
}
