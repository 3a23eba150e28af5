/*
 * Exercises the iMESSql data layer against a live database configured as oracle: queries that fill
 * tables, datasets, scalars and readers, statement lists checked by row counts, a per-table row
 * limit, array binding, batch serial numbers, per-lot batches, failed rows returned as XML and SQL
 * dialect tuning. LotTable is a class fixture, so xUnit builds it once before the first test of
 * iMESSqlTests and disposes it after the last, and all tests share one t017_lot table. Each test
 * therefore uses its own LotNo prefix (Q, E, M, A, B) so that its counts match only its own rows.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Microsoft.VisualBasic;
using iMESException;
using velvaNex.Base;
using velvaNex.DataBase;
using velvaNex.Settings;
using Xunit;

// 017 with DatabaseType=oracle on the Oracle.ManagedDataAccess stand-in over PostgreSQL; settings in App.config.
// The tests work on their own table t017_lot, made here and dropped afterwards.
public sealed class LotTable : IDisposable
{
    public LotTable()
    {
        // Create If Not Exists lets a table left behind by an aborted run be reused; the Delete
        // that follows clears its old rows, so every run starts from an empty table.
        string sql = "Create Table If Not Exists t017_lot (LotNo varchar(50), Qty integer, EventTime timestamp)";
        iMESSql.ExecuteSQLNoneQuery_NoLimitRows("oracle", iMESSqlTests.Conn, ref sql);
        sql = "Delete From t017_lot";
        iMESSql.ExecuteSQLNoneQuery_NoLimitRows("oracle", iMESSqlTests.Conn, ref sql);
    }

    public void Dispose()
    {
        string sql = "Drop Table t017_lot";
        iMESSql.ExecuteSQLNoneQuery_NoLimitRows("oracle", iMESSqlTests.Conn, ref sql);
    }
}

public class iMESSqlTests : IClassFixture<LotTable>
{
    /// <summary>
    /// A new AppSettings is built on each access, so every use reads the connection string from
    /// App.config again.
    /// </summary>
    public static string Conn => new AppSettings().GetConnectionString();

    private static void Exec(string sql) => iMESSql.ExecuteSQLNoneQuery_NoLimitRows("oracle", Conn, ref sql);

    /// <summary>
    /// Builds the SQL by concatenation, so table and where must be literal SQL text; the connection
    /// is closed in finally even when the scalar query throws.
    /// </summary>
    private static long Count(string table, string where)
    {
        IDbConnection cnn = iMESSql.CreateConnection();
        try { return Convert.ToInt64(iMESSql.ExecuteSQLQuery_Scalar("Select Count(*) From " + table + " Where " + where, cnn)); }
        finally { iMESSql.CloseConnection(cnn); }
    }

    [Fact]
    public void Queries_fill_a_table_a_dataset_a_scalar_and_a_reader_with_name_parameters()
    {
        Exec("Insert Into t017_lot (LotNo, Qty, EventTime) Values ('Q1', 5, To_Date('2024/03/05 14:07:09','YYYY/MM/DD HH24:MI:SS'))");
        var parameters = new List<clsDbParameter> { new clsDbParameter("LotNo", "Q1") };
        IDbConnection cnn = iMESSql.CreateConnection();
        try
        {
            var dt = new DataTable();
            // The adapter call returns the number of rows it filled: one here, for the single Q1
            // row.
            Assert.Equal(1, iMESSql.ExecuteSQLQuery_Adapter("Select LotNo, Qty, EventTime From t017_lot Where LotNo = :LotNo", dt, parameters, cnn));
            Assert.Equal(new DateTime(2024, 3, 5, 14, 7, 9), (DateTime)dt.Rows[0]["EventTime"]);

            var ds = new DataSet();
            // The same parameter list is bound here through an @ placeholder instead of the : form
            // used elsewhere, so both prefixes must resolve to the LotNo parameter.
            iMESSql.ExecuteSQLQuery_Adapter("Select Qty From t017_lot Where LotNo = @LotNo", ds, "Lot", parameters, cnn);
            Assert.Equal(5, Convert.ToInt32(ds.Tables["Lot"].Rows[0]["QTY"]));

            Assert.Equal(5, Convert.ToInt32(iMESSql.ExecuteSQLQuery_Scalar("Select Qty From t017_lot Where LotNo = :LotNo", parameters, cnn)));

            // Nvl and the Dual join are Oracle idioms that the query has to get through; with Dual
            // being one row, the join still yields exactly one row, which the second Read
            // confirms.
            using (DbDataReader dr = iMESSql.ExecuteSQLQuery_Reader("Select LotNo, Nvl(Qty, 0) Qty From t017_lot, Dual Where LotNo = :LotNo", parameters, cnn))
            {
                Assert.True(dr.Read());
                Assert.Equal("Q1", dr["LotNo"]);
                Assert.False(dr.Read());
            }
        }
        finally { iMESSql.CloseConnection(cnn); }
    }

    [Fact]
    public void Statements_run_in_one_transaction_and_a_wrong_row_count_undoes_them_all()
    {
        var sql = new Collection();
        sql.Add("Insert Into t017_lot (LotNo, Qty) Values ('E1', 1)");
        sql.Add("Insert Into t017_lot (LotNo, Qty) Values ('E2', 1)");
        sql.Add("Update t017_lot Set Qty = 2 Where LotNo Like 'E%'");
        // The Update touches both E rows, so the third expected count of 3 is wrong; the library
        // must throw and roll back the two inserts as well, which the Count of zero below checks.
        var rows = new Collection { 1, 1, 3 };
        var ex = Assert.Throws<MESException>(() => iMESSql.ExecuteSQLNoneQuery_ChkRowCount("oracle", Conn, sql, rows));
        Assert.Equal("0000-200032", ex.ErrorCode);
        Assert.Equal(0, Count("t017_lot", "LotNo Like 'E%'"));

        // With counts 1, 1 and 2 all three statements match and commit.
        rows = new Collection { 1, 1, 2 };
        iMESSql.ExecuteSQLNoneQuery_ChkRowCount("oracle", Conn, sql, rows);
        Assert.Equal(2, Count("t017_lot", "LotNo Like 'E%' And Qty = 2"));
        // tblSYSTrans keeps the executed text; quotes inside it are doubled in the filter, so
        // ''E%'' matches the stored 'E%'.
        Assert.True(Count("tblSYSTrans", "SQLText = 'Update t017_lot Set Qty = 2 Where LotNo Like ''E%''' And SQLType = 2") >= 1);
    }

    [Fact]
    public void The_row_limit_of_tblSYSDMLMonitor_stops_an_update_of_more_rows()
    {
        Exec("Insert Into t017_lot (LotNo, Qty) Values ('M1', 1)");
        Exec("Insert Into t017_lot (LotNo, Qty) Values ('M2', 1)");
        // Allows at most 1 row per statement on this table, keyed by the upper-case table name;
        // the finally block removes the row again so later tests are not limited.
        Exec("Insert Into tblSYSDMLMonitor (TableName, LimitRows) Values ('T017_LOT', 1)");
        try
        {
            string update = "Update t017_lot Set Qty = 7 Where LotNo Like 'M%'";
            // The Update matches M1 and M2, two rows, which exceeds the limit of 1, so it is
            // refused and nothing changes.
            var ex = Assert.Throws<MESException>(() => iMESSql.ExecuteSQLNoneQuery("oracle", Conn, ref update));
            Assert.Equal("0000-203105", ex.ErrorCode);
            Assert.Equal(0, Count("t017_lot", "LotNo Like 'M%' And Qty = 7"));
            // The refused statement text is recorded in tblSYSTrans_Error.
            Assert.True(Count("tblSYSTrans_Error", "SQLText = 'Update t017_lot Set Qty = 7 Where LotNo Like ''M%'''") >= 1);

            // Touching only M1 stays within the limit, so this one runs and exactly one row ends
            // up with Qty 7.
            update = "Update t017_lot Set Qty = 7 Where LotNo = 'M1'";
            iMESSql.ExecuteSQLNoneQuery("oracle", Conn, ref update);
            Assert.Equal(1, Count("t017_lot", "LotNo Like 'M%' And Qty = 7"));
        }
        finally { Exec("Delete From tblSYSDMLMonitor Where TableName = 'T017_LOT'"); }
    }

    [Fact]
    public void Array_binding_runs_each_element_and_binds_the_null_markers_as_null()
    {
        var when = new DateTime(2024, 6, 1, 8, 30, 0);
        var contents = new Dictionary<uint, _SQLContent>();
        uint index = 1;
        var names = new Dictionary<string, string> { { "LotNo", "Varchar" }, { "Qty", "Int32" }, { "EventTime", "DateTime" } };
        // index is passed by ref and reused by the next call, so both entries are numbered in one
        // sequence and run in the order added.
        iMESSql.funAddSQLContent_Parameter(contents, ref index, "Insert Into t017_lot (LotNo, Qty, EventTime) Values (:LotNo, :Qty, :EventTime)", -1, true, names,
            VarcharParameter: new Dictionary<string, string[]> { { "LotNo", new[] { "A1", "A2", "A3" } } },
            Int32Parameter: new Dictionary<string, int[]> { { "Qty", new[] { 1, -999, 3 } } },
            DateTimeParameter: new Dictionary<string, DateTime[]> { { "EventTime", new[] { when, iMESConst.defDateTime, when } } });
        // This Update runs after the array insert, so A3, inserted with Qty 3, ends with Qty 9.
        iMESSql.funAddSQLContent(contents, ref index, "Update t017_lot Set Qty = 9 Where LotNo = 'A3'", 1);

        Assert.Equal("success", iMESSql.ExecuteSQLNoneQuery_ArrayBinding("oracle", Conn, contents, true, true));
        Assert.Equal(1, Count("t017_lot", "LotNo = 'A1' And Qty = 1 And EventTime = To_Date('2024/06/01 08:30:00','YYYY/MM/DD HH24:MI:SS')"));
        Assert.Equal(1, Count("t017_lot", "LotNo = 'A2' And Qty Is Null And EventTime Is Null"));
        Assert.Equal(1, Count("t017_lot", "LotNo = 'A3' And Qty = 9"));
    }

    [Fact]
    public void Batch_serial_numbers_count_up_from_the_sequence()
    {
        IDbConnection cnn = iMESSql.CreateConnection();
        try
        {
            string first = iMESSql.InitBRBatchSerial(cnn, "oracle", Conn);
            string second = iMESSql.InitBRBatchSerial(cnn, "oracle", Conn);
            string prefix = "B" + DateTime.Now.ToString("yyMM");
            Assert.Matches("^" + prefix + @"\d{8}$", first);
            // Substring(5) strips the B and the four yyMM digits, leaving the 8-digit counter; the
            // second call must yield a larger number than the first.
            Assert.True(long.Parse(second.Substring(5)) > long.Parse(first.Substring(5)), first + " then " + second);
        }
        finally { iMESSql.CloseConnection(cnn); }
    }

    [Fact]
    public void Batch_statements_run_for_each_lot_and_a_wrong_row_count_undoes_them()
    {
        Exec("Insert Into t017_lot (LotNo, Qty) Values ('B1', 1)");
        Exec("Insert Into t017_lot (LotNo, Qty) Values ('B2', 1)");
        var lots = new DataTable();
        lots.Columns.Add("LotNo");
        lots.Rows.Add("B1");
        lots.Rows.Add("B2");
        var sql = new Collection();
        // The ? placeholder is filled with each lot's LotNo, as the logged text with 'B2' below
        // shows.
        sql.Add("Update t017_lot Set Qty = Qty + 1 Where LotNo=?");

        // The expected count of 1 applies to each per-lot run of the statement.
        iMESSql.ExecuteSQLNoneQuery_Batch_ChkRowCount("oracle", Conn, sql, new Collection { 1 }, "", lots);
        Assert.Equal(2, Count("t017_lot", "LotNo In ('B1', 'B2') And Qty = 2"));
        Assert.True(Count("tblSYSTrans", "SQLText = 'Update t017_lot Set Qty = Qty + 1 Where LotNo=''B2'''") >= 1);

        // Each lot's Update touches one row, not 2, so this run throws and is rolled back: both
        // lots stay at Qty 2 instead of 3.
        var ex = Assert.Throws<MESException>(() => iMESSql.ExecuteSQLNoneQuery_Batch_ChkRowCount("oracle", Conn, sql, new Collection { 2 }, "", lots));
        Assert.Equal("0000-200032", ex.ErrorCode);
        Assert.Equal(2, Count("t017_lot", "LotNo In ('B1', 'B2') And Qty = 2"));
    }

    [Fact]
    public void A_failed_row_comes_back_as_xml_holding_its_values()
    {
        var ds = new DataSet();
        var dt = ds.Tables.Add("Lot");
        dt.Columns.Add("SQLCOMMAND");
        dt.Columns.Add("LotNo");
        // The statement targets a table that does not exist, so the row fails; its value holds &
        // and < to check that the returned XML escapes them.
        dt.Rows.Add("Update t017_no_such_table Set Qty = 1 Where LotNo = 'R&D<1>'", "R&D<1>");
        var xml = new System.Xml.XmlDocument();
        xml.LoadXml(iMESSql.ExecuteSQLNoneQuery_Upd2("oracle", Conn, ds));
        // LoadXml only succeeds on well-formed XML, and the failed row's LotNo is read back under
        // an element named after its table, Lot.
        Assert.Equal("R&D<1>", xml.SelectSingleNode("//Lot/LotNo").InnerText);
    }

    [Fact]
    public void For_SQL_Server_an_Oracle_function_is_renamed_and_the_rest_keeps_its_case()
    {
        string sql = "Select NVL(Qty, 0) From t017_lot Where LotNo = 'lot-a'";
        // Only the NVL function name changes for mssql; the lower-case literal lot-a passes
        // through untouched.
        Assert.Equal("Select ISNULL(Qty, 0) From t017_lot Where LotNo = 'lot-a'", iMESSql.SQLCommandTuning("mssql", ref sql));
    }
}
