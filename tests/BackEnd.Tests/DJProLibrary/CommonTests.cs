using System;
using System.Collections.Generic;
using System.IO;
using System.Data;
using System.Linq;
using DJProLibrary;
using DJProLibrary.Data;
using DJProLibrary.Databases.Structures;
using Xunit;
using DbAction = TelneRel.Data.DbManager.DbAction;

namespace BackEnd.Tests.DJProLibrary
{
    public class CommonTests
    {
        [Fact]
        public void ARadioFolderLoadsItsCategoriesSourcesSongsAndUsers()
        {
            using (RadioFolder radio = new RadioFolder())
            {
                Common common = new Common();
                common.InitCommon(null, "", radio.CommandLine);

                Assert.Equal(2, common.MusicSources.Count);
                Assert.Equal(new[] { "JINGLE", "SOCIAL" }, common.Categori.Select(r => r["TABELLA"].ToString()));
                // The songs and advertising archives are categories of every radio.
                Assert.Equal(new[] { "PUBBLI", "CANFONTI", "JINGLE", "SOCIAL" }, common.GetCategories().Select(c => c.Table));
                Categori jingles = common.GetCategory(6);
                Assert.Equal("Jingles", jingles.Description);
                Assert.Equal(common.GetCategory("social").TypesCode, 8);

                Assert.Equal("Sunrise", common.GetSongDataRow("0000002001")["CANZONE"]);
                Assert.Null(common.GetSongDataRow("0000009001"));
                // Of the two pop songs only the one with marks counts: 214 - 0.5.
                Assert.Equal(213.5, common.GetAverageDuration("CANFONTI", new Dictionary<string, string> { { "GENERE_", "POP" } }));

                List<global::DJProLibrary.MusicMachine.Classes.UserSettings> users = common.LoadFunctionsPerUser();
                Assert.Equal(new[] { "Admin", "Mario" }, users.Select(u => u.Name));
                Assert.True(users[1].Allowed);
            }
        }

        [Fact]
        public void ARecordIsInsertedWithTheNextCodeModifiedAndDeleted()
        {
            using (RadioFolder radio = new RadioFolder())
            {
                Common common = new Common();
                common.InitCommon(null, "", radio.CommandLine);
                DbManagerDJPro db = common.DataBaseManager;
                db.Table = "JINGLE";
                db.DataTable = db.LoadTableToDataTable("JINGLE");
                db.Action = DbAction.Insert;
                db.NewRow();
                Assert.True(db.SetMultipleValue(new Audio { nome = "Weekend", genere_ = "ID", percorso = "AUDIO/JINGLE/000C.mp3", durata = 7.5 }));
                Assert.True(db.Execute());

                DataRow added = db.LoadTableToListDataRow("JINGLE", "NOME = 'Weekend'").Single();
                // The codes run like an odometer over digits and letters: 000B is followed by 000C.
                Assert.Equal("000C", added["CODICE"]);
                Assert.Equal(7.5, added["DURATA"]);

                db.CurrentRow = added;
                db.Action = DbAction.Modify;
                Audio audio = (Audio)db.GetAllData();
                audio.nome = "Weekend mix";
                db.SetMultipleValue(audio);
                Assert.True(db.Execute());
                Assert.Equal("Weekend mix", db.LoadTableToListDataRow("SELECT NOME FROM JINGLE WHERE CODICE = '000C'").Single()["NOME"]);

                db.Action = DbAction.Delete;
                Assert.True(db.Execute());
                Assert.Equal(new[] { "000A", "000B" }, db.LoadTableToListDataRow("JINGLE").Select(r => r["CODICE"].ToString()));
            }
        }

        [Fact]
        public void ASongKeepsItsItalianMarkThroughAnEditAndALoad()
        {
            using (RadioFolder radio = new RadioFolder())
            {
                Common common = new Common();
                common.InitCommon(null, "", radio.CommandLine);
                DbManagerDJPro db = common.DataBaseManager;
                db.Table = "CANFONTI";
                db.DataTable = db.LoadTableToDataTable("CANFONTI");
                db.CurrentRow = db.LoadTableToListDataRow("CANFONTI", "CODICEDISC = '0000003'").Single();
                db.Action = DbAction.Modify;
                Song song = (Song)db.GetAllData();
                Assert.True(song.italiana);
                song.canzone = "Mare blu";
                db.SetMultipleValue(song);
                Assert.True(db.Execute());

                db.CurrentRow = db.LoadTableToListDataRow("CANFONTI", "CODICEDISC = '0000003'").Single();
                song = (Song)db.GetAllData();
                Assert.Equal("Mare blu", song.canzone);
                Assert.True(song.italiana);
            }
        }

        [Fact]
        public void AFolderWithoutTheDatabaseIsReportedAndNoDatabaseIsMade()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "nodb" + Guid.NewGuid().ToString("N"))).FullName;
            DbManagerDJPro db = new DbManagerDJPro();
            Exception error = null;
            db.OnError += ex => error = ex;
            Assert.Equal("", db.OpenConnection(folder));
            Assert.IsType<FileNotFoundException>(error);
            Assert.False(File.Exists(Path.Combine(folder, "DJPro.db")));
        }
    }
}
