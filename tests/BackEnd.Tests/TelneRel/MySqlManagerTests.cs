using System.Collections;
using System.Data;
using System.Data.Common;
using System.Linq;
using BackEnd.Tests.Servers;
using TelneRel.Data.DataSource;
using TelneRel.Data.DbManager;
using Xunit;

namespace BackEnd.Tests.TelneRel
{
    public class MySqlManagerTests
    {
        [Fact]
        public void TheManagerListsCreatesInsertsWithParametersAndReadsBackAndTheInputLoadsTheSchema()
        {
            using (MariaDb db = new MariaDb())
            using (MySqlManager manager = new MySqlManager())
            {
                Assert.NotEqual("", manager.OpenConnection("127.0.0.1", db.Port, "tester", "wrong"));
                Assert.False(manager.IsConnected);

                Assert.Equal("", manager.OpenConnection("127.0.0.1", db.Port, "telnerel", "tester", "secret"));
                Assert.Contains("telnerel", manager.GetDatabases());
                Assert.True(manager.ExecuteNonQuery("CREATE TABLE songs (code INT PRIMARY KEY, title VARCHAR(80), artist VARCHAR(80))"));
                Assert.Equal(new[] { "songs" }, manager.GetTables());
                Assert.Equal(new[] { "code", "title", "artist" }, manager.GetColumns("songs"));

                // A value with a quote goes in as a parameter, and a null as SQL NULL.
                Assert.True(manager.ExecuteNonQuery("INSERT INTO songs (code, title, artist)", new ArrayList { 2, "Don't stop", null }));
                Assert.True(manager.ExecuteNonQuery("INSERT INTO songs (code, title, artist)", new ArrayList { 1, "Blue", "Ann" }));
                Assert.False(manager.ExecuteNonQuery("INSERT INTO songs (code, title, artist)", new ArrayList { 1, "Again", "Ann" }));
                Assert.Equal(new[] { "Blue", "Don't stop" }, manager.GetRowsValue("songs", "title", "code"));
                using (DbDataReader reader = manager.ExecuteReader("SELECT artist FROM songs WHERE code = 2"))
                {
                    Assert.True(reader.Read());
                    Assert.True(reader.IsDBNull(0));
                }
                // A stored procedure's arguments are filled in the order given, whatever their names.
                Assert.True(manager.ExecuteNonQuery("CREATE PROCEDURE by_artist(s VARCHAR(80), c INT) SELECT title FROM songs WHERE artist = s AND code = c"));
                using (DbDataReader reader = manager.ExecuteStoredProcedure("by_artist", new ArrayList { "Ann", 1 }))
                {
                    Assert.True(reader.Read());
                    Assert.Equal("Blue", reader.GetString(0));
                }
                Assert.True(manager.CloseConnection());

                // A refused sign-in is told through the event.
                InputMySql refused = new InputMySql { sHost = "127.0.0.1", iPort = db.Port, sDbName = "telnerel", sUname = "tester", sPword = "wrong" };
                string error = null;
                refused.OnSqlConnectionException += message => error = message;
                Assert.False(refused.loadDataSource());
                Assert.Contains("tester", error);

                InputMySql input = new InputMySql { sHost = "127.0.0.1", iPort = db.Port, sDbName = "telnerel", sUname = "tester", sPword = "secret" };
                Assert.True(input.loadDataSource());
                DataTable schema = Assert.Single(input.dsTables.Tables.Cast<DataTable>());
                Assert.Equal("songs", schema.TableName);
                Assert.Equal(new[] { "code", "title", "artist" }, schema.Rows.Cast<DataRow>().Select(r => (string)r["ColumnName"]));
            }
        }
    }
}
