/*
 * Runs SimpleDataObject against the database behind the "MES" entry, covering several areas:
 * parameterised SQL, paging and readers on one object, transactions, attribute-mapped insert,
 * update and delete, refusal of keyless changes, an encrypted column, retry reporting, a
 * connection entry read from a file, schema reading and the Crypto helper. ItemTable is an xUnit
 * class fixture, so t001_item is recreated once before the tests in SimpleDataObjectTests and
 * dropped after all of them. The tests share that table, so each one uses its own key prefix (R,
 * T, C, K, S) and deletes its rows itself.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Security.Cryptography;
using Core.DataObject;
using Core.DataObject.CPO;
using Xunit;

namespace Core.DataObject.Tests
{
    /// <summary>
    /// Maps t001_item with code as the key column. qty is nullable so an Item can leave it unset,
    /// and the tests show that an unset property is left out of an update rather than written as
    /// NULL.
    /// </summary>
    [CDO(TableName = "t001_item")]
    public class Item
    {
        [CDO(ColumnName = "code", PrimaryKey = true)]
        public string code { get; set; }
        [CDO(ColumnName = "name")]
        public string name { get; set; }
        [CDO(ColumnName = "qty")]
        public int? qty { get; set; }
    }

    /// <summary>
    /// Reads and writes the same t001_item rows as Item but maps only code and the secret column.
    /// CryptoMode = 1 marks secret for encryption.
    /// </summary>
    [CDO(TableName = "t001_item")]
    public class SecretItem
    {
        [CDO(ColumnName = "code", PrimaryKey = true)]
        public string code { get; set; }
        [CDO(ColumnName = "secret", CryptoMode = 1)]
        public string secret { get; set; }
    }

    /// <summary>Creates the test's own table t001_item and drops it afterwards.</summary>
    public class ItemTable : IDisposable
    {
        /// <summary>
        /// Drops before creating, so a table left behind by an aborted earlier run does not make
        /// CREATE TABLE fail.
        /// </summary>
        public ItemTable()
        {
            using (var db = new SimpleDataObject("MES", false))
            {
                db.ExecuteNonQuery("DROP TABLE IF EXISTS t001_item");
                db.ExecuteNonQuery("CREATE TABLE t001_item (code varchar(20) PRIMARY KEY, name varchar(50), qty integer, secret varchar(400))");
            }
        }

        public void Dispose()
        {
            using (var db = new SimpleDataObject("MES", false)) db.ExecuteNonQuery("DROP TABLE IF EXISTS t001_item");
        }
    }

    public class SimpleDataObjectTests : IClassFixture<ItemTable>
    {
        static List<IDbDataParameter> Params(SimpleDataObject db, params object[] nameValues)
        {
            var list = new List<IDbDataParameter>();
            for (int i = 0; i < nameValues.Length; i += 2) list.Add(db.Base_GetDbParamInstance((string)nameValues[i], nameValues[i + 1]));
            return list;
        }

        [Fact]
        public void OneObjectRunsManyStatements_PlainPagedAndReader()
        {
            using (var db = new SimpleDataObject("MES", false))
            {
                // Each insert must report exactly one affected row. The qty values 1 to 5 are
                // summed to 15 further down.
                for (int i = 1; i <= 5; i++)
                    Assert.Equal(1, db.ExecuteNonQuery("INSERT INTO t001_item (code, name, qty) VALUES (@code, @name, @qty)",
                        Params(db, "@code", "R" + i, "@name", "row " + i, "@qty", i)));

                // The same object queries again and again on its shared command.
                for (int round = 0; round < 3; round++)
                {
                    DataTable all = db.GetDataTableBySql("SELECT * FROM t001_item WHERE code LIKE @p ORDER BY code", Params(db, "@p", "R%"));
                    Assert.Equal(5, all.Rows.Count);
                }
                // Out of the ordered rows R1 to R5, the two 2s must yield exactly R3 and R4, the
                // second window of two rows.
                DataTable page = db.GetDataTableBySql("SELECT code FROM t001_item WHERE code LIKE 'R%' ORDER BY code", 2, 2, "page");
                Assert.Equal(new[] { "R3", "R4" }, new[] { page.Rows[0][0], page.Rows[1][0] });

                using (IDataReader reader = db.GetDataReaderBySql("SELECT sum(qty) FROM t001_item WHERE code LIKE @p", Params(db, "@p", "R%")))
                {
                    Assert.True(reader.Read());
                    // The sum of qty over R1 to R5 is 1+2+3+4+5 = 15, and it comes back as a
                    // 64-bit integer, hence 15L and GetInt64.
                    Assert.Equal(15L, reader.GetInt64(0));
                }
                Assert.Equal(5, db.ExecuteNonQuery("DELETE FROM t001_item WHERE code LIKE 'R%'"));
            }
        }

        [Fact]
        public void Transaction_RollbackDiscardsAndCommitKeeps()
        {
            using (var db = new SimpleDataObject("MES", false))
            {
                db.BeginTransaction();
                db.ExecuteNonQuery("INSERT INTO t001_item (code) VALUES ('T1')");
                // The uncommitted row is already visible here, so reads on the object run inside
                // its open transaction on the same connection.
                Assert.Single(db.GetDataTableBySql("SELECT code FROM t001_item WHERE code = 'T1'").Rows);
                db.Rollback();
                Assert.Empty(db.GetDataTableBySql("SELECT code FROM t001_item WHERE code = 'T1'").Rows);

                db.BeginTransaction();
                db.ExecuteNonQuery("INSERT INTO t001_item (code) VALUES ('T2')");
                db.Commit();
                Assert.Single(db.GetDataTableBySql("SELECT code FROM t001_item WHERE code = 'T2'").Rows);
                db.ExecuteNonQuery("DELETE FROM t001_item WHERE code = 'T2'");
            }
        }

        [Fact]
        public void CdoClasses_SubmitAndMap()
        {
            using (var db = new SimpleDataObject("MES", false))
            {
                Assert.Equal(1, db.SubmitInsert(new Item { code = "C1", name = "one", qty = 1 }));
                Assert.Equal(2, db.SubmitMultiInsert(new List<Item> { new Item { code = "C2", name = "two", qty = 2 }, new Item { code = "C3", name = "three", qty = 3 } }));

                Assert.Equal(1, db.SubmitUpdate(new Item { code = "C1", qty = 10 }));
                Assert.Equal(2, db.SubmitMultiUpdate(new List<Item> { new Item { code = "C2", name = "TWO" }, new Item { code = "C3", name = "THREE" } }));
                // A name in the null-column list is written as NULL.
                Assert.Equal(1, db.SubmitUpdate(new Item { code = "C3", name = "x" }, new List<string> { "name" }));

                List<Item> items = db.MapData<Item>("SELECT * FROM t001_item WHERE code LIKE @p ORDER BY code", Params(db, "@p", "C%"));
                // Traced values: C1 keeps name "one" because its update set only qty; C2 keeps qty
                // 2; C3's name is empty although "x" was passed, because the null-column list
                // overrides the value.
                Assert.Equal(new[] { "C1:one:10", "C2:TWO:2", "C3::3" }, items.ConvertAll(x => x.code + ":" + x.name + ":" + x.qty).ToArray());
                // The JSON holds only the selected columns, so qty is absent even though Item has
                // that property.
                Assert.Equal("[{\"code\":\"C2\",\"name\":\"TWO\"}]", db.MapDataJson<Item>("SELECT code, name FROM t001_item WHERE code = 'C2'"));

                Assert.Equal(1, db.SubmitDelete(new Item { code = "C1" }));
                Assert.Equal(2, db.SubmitMultiDelete(new List<Item> { new Item { code = "C2" }, new Item { code = "C3" } }));
                // With no matching rows MapData gives null, not an empty list.
                Assert.Null(db.MapData<Item>("SELECT * FROM t001_item WHERE code LIKE 'C%'"));
            }
        }

        [Fact]
        public void UpdateAndDeleteWithoutAKey_AreRefusedAndTheTableStays()
        {
            using (var db = new SimpleDataObject("MES", false))
            {
                db.SubmitMultiInsert(new List<Item> { new Item { code = "K1", name = "one" }, new Item { code = "K2", name = "two" } });
                // An Item with no code has no key to build a WHERE clause from, so the call must
                // throw. The check that follows shows no row was changed.
                Assert.ThrowsAny<Exception>(() => db.SubmitUpdate(new Item { name = "all" }));
                Assert.ThrowsAny<Exception>(() => db.SubmitMultiUpdate(new List<Item> { new Item { name = "all" } }));
                Assert.ThrowsAny<Exception>(() => db.SubmitDelete(new Item { name = "one" }));
                List<Item> items = db.MapData<Item>("SELECT * FROM t001_item WHERE code LIKE 'K%' ORDER BY code");
                Assert.Equal(new[] { "K1:one", "K2:two" }, items.ConvertAll(x => x.code + ":" + x.name).ToArray());
                db.ExecuteNonQuery("DELETE FROM t001_item WHERE code LIKE 'K%'");
            }
        }

        [Fact]
        public void EncryptedColumn_FailsWithoutTheKeyBundle_PlainColumnsRun()
        {
            // The CPK key bundle is a placeholder: an encrypted column cannot be written, while
            // the same object goes on serving plain columns.
            using (var db = new SimpleDataObject("MES", false))
            {
                Assert.Throws<SqlErrorException>(() => db.SubmitInsert(new SecretItem { code = "S1", secret = "hidden" }));
                // The failed insert left no row behind.
                Assert.Null(db.MapData<SecretItem>("SELECT * FROM t001_item WHERE code = 'S1'"));
                // With secret unset the insert needs no key and succeeds on the same object.
                Assert.Equal(1, db.SubmitInsert(new SecretItem { code = "S1" }));
                Assert.Equal(1, db.SubmitDelete(new SecretItem { code = "S1" }));
            }
        }

        [Fact]
        public void FailedStatement_RetriedThenReportedWithItsSql()
        {
            using (var db = new SimpleDataObject("MES", false))
            {
                // A null code violates the primary key, so every try fails. After the third try
                // the SqlErrorException carries the SQL text and the parameter list, in which each
                // name is followed by a colon.
                var ex = Assert.Throws<SqlErrorException>(() => db.ExecuteNonQuery("INSERT INTO t001_item (code) VALUES (@code)", Params(db, "@code", null), 3));
                Assert.Contains("INSERT INTO t001_item", ex.Message);
                Assert.Contains("@code:", ex.Message);
                // With fewer than three tries the last failure is still reported.
                Assert.ThrowsAny<Exception>(() => db.ExecuteNonQuery("INSERT INTO t001_item (code) VALUES (@code)", Params(db, "@code", null), 1));
                // The object stays usable after the failure.
                Assert.Equal(0, db.GetDataTableBySql("SELECT * FROM t001_item WHERE code = 'none'").Rows.Count);
            }
        }

        [Fact]
        public void FileProvider_TakesProviderAndConnectionFromTheFile()
        {
            // The relative name resolves against the working directory. The "MESFILE" entry is
            // expected to read its provider and connection string from this file; provider PGSQL
            // gives "@" as the parameter mark.
            string path = Path.GetFullPath("core-dataobject-tests.connection.json");
            File.WriteAllText(path, "{\"ProviderName\":\"PGSQL\",\"ConnectionString\":\"Host=127.0.0.1;Port=5432;Database=mes;Username=mes;Password=mes\"}");
            try
            {
                using (var db = new SimpleDataObject("MESFILE", false))
                    Assert.Equal("@", db.GetSqlParamMark());
                // A second object is built from the same file to check that it can also open a
                // connection and run a query, not just report the mark.
                using (var db = new SimpleDataObject("MESFILE", false))
                    Assert.Equal(1, db.GetDataTableBySql("SELECT 1 AS one").Rows.Count);
            }
            finally { File.Delete(path); }
        }

        [Fact]
        public void SchemaDataObject_ReadsColumnsKeyAndLengths()
        {
            using (var schema = new SchemaDataObject("t001_item", "PGSQL", "Host=127.0.0.1;Port=5432;Database=mes;Username=mes;Password=mes"))
            {
                DataTable table = schema.GetSchemaTable();
                // Columns come back in the table's declared order, and the varchar(50) and integer
                // columns give MaxLength 50 and type int.
                Assert.Equal(new[] { "code", "name", "qty", "secret" }, new[] { table.Columns[0].ColumnName, table.Columns[1].ColumnName, table.Columns[2].ColumnName, table.Columns[3].ColumnName });
                Assert.Equal("code", table.PrimaryKey[0].ColumnName);
                Assert.Equal(50, table.Columns["name"].MaxLength);
                Assert.Equal(typeof(int), table.Columns["qty"].DataType);
                // The literal is wrapped in single quotes and its inner quote doubled, as standard
                // SQL escapes it.
                Assert.Equal("'it''s'", schema.GenerateColumnString("it's", typeof(string)));
            }
        }

        [Fact]
        public void Crypto_HashesDesAndRsaWithCallerKeys()
        {
            var crypto = new Crypto();
            // The results are Base64 strings: MD5's 16 bytes become 24 characters and SHA-256's 32
            // bytes become 44.
            Assert.Equal("XUFAKrxLKna5cZ2REBfFkg==", crypto.MD5Encryption("hello"));
            Assert.Equal("LPJNul+wow4m6DsqxbninhsWHlwfp0JecwQzYpOLmCQ=", crypto.SAH256Encryption("hello"));

            // Key and IV are each 8 characters, matching DES's 8-byte key and block.
            string des = crypto.DESEncryption("lot 42", "k3y4des!", "iv8bytes");
            Assert.NotEqual("lot 42", des);
            Assert.Equal("lot 42", crypto.DESDecryption(des, "k3y4des!", "iv8bytes"));

            using (var rsa = new RSACryptoServiceProvider(1024))
            {
                // The public-only XML goes in for encryption and the XML with private parts for
                // decryption, so the round trip needs both halves of the same 1024-bit pair.
                var key = new EncryptorKey(rsa.ToXmlString(false), rsa.ToXmlString(true));
                string text = new string('x', 300); // longer than one 117-byte block
                Assert.Equal(text, crypto.RSADecryptor(crypto.RSAEncryptor(text, key), key));
            }
        }
    }
}
