using System;
using System.IO;
using Mono.Data.Sqlite;
using VelroTo.AccessScriptExec;
using Xunit;

namespace CSharp.Tests
{
    public class AccessScriptExecTests
    {
        // The program looks for <common application data>/VelroTo/<folder>/<name>.accdb (here a SQLite file).
        static string DatabaseFile(string folder, string name) =>
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "VelroTo", folder, name + ".accdb");

        static void RunProgram(string name) =>
            typeof(MSAccessControl).Assembly.EntryPoint.Invoke(null, new object[] { new[] { name } });

        static string Query(string file, string sql)
        {
            using var db = new SqliteConnection("Data Source=" + file);
            db.Open();
            using var cmd = new SqliteCommand(sql, db);
            return Convert.ToString(cmd.ExecuteScalar());
        }

        [Theory]
        [InlineData("XsUpgrade", "XsUpgrade")]
        [InlineData("Solo", "PhoneBOX Solo")]
        public void UpgradeAddsRecordingTablesAndCallColumnsOnlyOnce(string name, string folder)
        {
            var file = DatabaseFile(folder, name);
            var dir = Path.GetDirectoryName(file);
            if (Directory.Exists(dir)) Directory.Delete(dir, true);
            Directory.CreateDirectory(dir);
            try
            {
                Query(file, "CREATE TABLE Call (CallGuid GUID, Number VARCHAR(50))");

                RunProgram(name);

                Assert.Equal("RecordingGuid,RecordingTime,RecordingLength,BitRate,SampleRate,Channels",
                    Query(file, "SELECT group_concat(name) FROM pragma_table_info('Recording')"));
                Assert.Equal("RecordingGuid", Query(file,
                    "SELECT group_concat(i.name) FROM pragma_index_list('Recording') k, pragma_index_info(k.name) i WHERE k.\"unique\""));
                Assert.Equal("CallGuid,RecordingGuid", Query(file,
                    "SELECT group_concat(i.name) FROM pragma_index_list('CallRecording') k, pragma_index_info(k.name) i WHERE k.\"unique\""));
                Assert.Equal("CallGuid,Number,Gender,Age", Query(file, "SELECT group_concat(name) FROM pragma_table_info('Call')"));
                var schema = Query(file, "SELECT group_concat(sql, ';') FROM sqlite_master");

                RunProgram(name);

                Assert.Equal(schema, Query(file, "SELECT group_concat(sql, ';') FROM sqlite_master"));
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void MissingDatabaseEndsQuietlyWithoutCreatingIt()
        {
            var file = DatabaseFile("XsMissing", "XsMissing");

            RunProgram("XsMissing");

            Assert.False(File.Exists(file));
        }
    }
}
