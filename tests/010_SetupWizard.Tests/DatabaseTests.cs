using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using Xunit;

namespace SetupWizard.Tests
{
    public class DatabaseTests : IDisposable
    {
        private readonly string m_fileName = Path.Combine(Path.GetTempPath(), "010-data-" + Guid.NewGuid().ToString("N") + ".db3");

        public void Dispose() => File.Delete(m_fileName);

        private List<string> Rows(SQLiteConnection connection)
        {
            List<string> rows = new List<string>();
            using (SQLiteCommand command = new SQLiteCommand("SELECT Name, EmuNumber FROM DATA ORDER BY Name", connection))
            using (SQLiteDataReader reader = command.ExecuteReader())
            {
                while (reader.Read()) rows.Add(reader.GetString(0) + "=" + reader.GetInt64(1));
            }
            return rows;
        }

        /// <summary>
        /// Moving systems between slots renumbers their games: a swap and a move at once.
        /// </summary>
        [Fact]
        public void ReplaceEmulatorRenumbersTheGames()
        {
            string connectionString = "Data Source=" + m_fileName;
            using (SQLiteConnection connection = new SQLiteConnection(connectionString))
            {
                connection.Open();
                new SQLiteCommand("CREATE TABLE DATA(EmuNumber INTEGER, Name TEXT); INSERT INTO DATA VALUES (1,'a'),(1,'b'),(2,'c'),(3,'d'),(5,'e');", connection).ExecuteNonQuery();
            }

            // As the system list opens it (SystemProfileSelection).
            new Database(connectionString + ";Pooling=true;FailIfMissing=true", "Data").ReplaceEmulator(new[] { 1, 2, 3 }, new[] { 2, 1, 4 });

            using (SQLiteConnection connection = new SQLiteConnection(connectionString))
            {
                connection.Open();
                Assert.Equal(new[] { "a=2", "b=2", "c=1", "d=4", "e=5" }, Rows(connection));
            }
        }
    }
}
