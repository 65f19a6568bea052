using System;
using System.Data.SQLite;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml.XPath;
using Dorsarix.FrontEnd;
using Dorsarix.Tools;

namespace SetupWizard
{
	public class Database
	{
		SQLiteConnection m_sqlLiteConnection;
		SQLiteDataAdapter m_sqlLiteDataAdapter;

		public Database(string connection, string tableName)
		{
			string strSql = "SELECT * FROM " + tableName;

			m_sqlLiteConnection = new SQLiteConnection(connection);
			m_sqlLiteDataAdapter = new SQLiteDataAdapter(strSql, connection);


		}

		/// <summary>
		/// Both arrays are matched by index and must be the same length, since destArray is read at
		/// every srcArray index. Both passes run in one transaction, kept only when every update
		/// succeeds; any failure is silently ignored and the connection closed.
		/// </summary>
		public void ReplaceEmulator(int[] srcArray, int[] destArray)
		{
			try
			{
		   		m_sqlLiteConnection.Open();
				SQLiteTransaction transaction = m_sqlLiteConnection.BeginTransaction();
				bool updated = true;

				List<string> cols = new List<string>();
				List<string> vals = new List<string>();

				cols.Add("EmuNumber");

				for(int i = 0; i < srcArray.Length; ++i)
				{
					vals.Clear();
					// Each source number is first moved to dest + 10000, so a renumbered row can
					// never land on a number a later source still has; a swap of 1 and 2 goes
					// 1→10002 and 2→10001, and the second pass turns these into 2 and 1.
					vals.Add((destArray[i] + 10000).ToString());
					updated &= UpdateRecord(m_sqlLiteConnection, "DATA", cols, vals, "EmuNumber=" + srcArray[i].ToString());
				}

				for(int i = 0; i < srcArray.Length; ++i)
				{
					vals.Clear();
					vals.Add(destArray[i].ToString());
					// The second pass strips the offset, e.g. 10002 becomes 2; this only works
					// while no real entry already sits at 10000 or above.
					updated &= UpdateRecord(m_sqlLiteConnection, "DATA", cols, vals, "EmuNumber=" + (destArray[i] + 10000).ToString());
				}

				// A failed update undoes the whole renumbering, so no row is left at an offset number.
				if (updated) transaction.Commit(); else transaction.Rollback();

				m_sqlLiteConnection.Close();

			}
			catch
			{
				m_sqlLiteConnection.Close();
			}
		}

		/// <summary>
		/// Values are bound as parameters, but table, field names and the where text go straight
		/// into the SQL; both lists are trimmed in place and must have equal counts.
		/// </summary>
		public bool UpdateRecord(SQLiteConnection sqlLiteConnection, string table, List<string> fieldArray, List<string> valueArray, string where)
		{
			string strSQL = "";

			for (int i = 0; i < fieldArray.Count; i++)
			{
				fieldArray[i] = fieldArray[i].Trim();
				valueArray[i] = valueArray[i].Trim();
			}

			strSQL = "UPDATE " + table + " SET ";
			for (int i = 0; i < fieldArray.Count; i++)
			{
				// A value reading NULL in any case is written as SQL NULL rather than bound, and
				// gets no parameter below.
				if (valueArray[i].ToUpper() == "NULL")
				{
					strSQL += fieldArray[i] + " = NULL";
				}
				else
				{
					strSQL += fieldArray[i] + " = @p" + i.ToString();
				}
				if (i < fieldArray.Count - 1)
				{
					strSQL += ", ";
				}
			}
			strSQL += " WHERE " + where;

			SQLiteCommand sqlCommand = new SQLiteCommand(strSQL, sqlLiteConnection);

			for (int i = 0; i < fieldArray.Count; i++)
			{
				if (valueArray[i].ToUpper() != "NULL")
				{
					sqlCommand.Parameters.AddWithValue("@p" + i.ToString(), valueArray[i]);
				}
			}

			try
			{
				sqlCommand.ExecuteNonQuery();
				sqlCommand.Dispose();
				return true;
			}


			catch
			{
				sqlCommand.Dispose();
				return false;
			}

		}
		    
}
}
