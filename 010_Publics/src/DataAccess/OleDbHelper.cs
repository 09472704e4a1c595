/*
 * Runs SQL text through OLE DB, using a connection string read once from the string table in the
 * constructor. Each call builds a fresh connection through CreateConnection. The non-query and
 * scalar calls open and close that connection themselves. The reader call leaves it open until the
 * caller closes the reader. The table call lets the data adapter open and close it.
 */
using System;
using System.Data.OleDb;
using System.Data;

namespace DataAccess
{
  internal class OleDbHelper
  {
    private string connectionString;

    public OleDbConnection CreateConnection()
    {
      return new OleDbConnection(connectionString);
    }

    public int ExecuteNonQuery2(string sql)
    {
      int result = 0;
      OleDbConnection connection = CreateConnection();
      try
      {
        try
        {
          connection.Open();
          OleDbCommand command = new OleDbCommand(sql, connection);
          result = command.ExecuteNonQuery();
        }
        catch (Exception ex)
        {
          throw ex;
        }
      }
      finally
      {
        // Checked because Open may throw before the connection ever leaves the Closed state.
        if (connection.State != ConnectionState.Closed)
        {
          connection.Close();
        }
      }
      return result;
    }

    public OleDbDataReader ExecuteReader2(string sql)
    {
      OleDbDataReader reader = null;
      OleDbConnection connection = CreateConnection();
      connection.Open();
      OleDbCommand command = new OleDbCommand(sql, connection);
      // CloseConnection ties the connection to the reader, so the caller must close the reader to
      // release the connection.
      reader = command.ExecuteReader(CommandBehavior.CloseConnection);
      return reader;
    }

    public DataTable FillTable(string sql)
    {
      DataSet dataSet = new DataSet();
      OleDbConnection connection = CreateConnection();
      OleDbDataAdapter adapter = new OleDbDataAdapter(sql, connection);
      // Fill opens a closed connection itself and closes it again afterwards, so no explicit Open
      // is needed here.
      adapter.Fill(dataSet);
      // Only the first result set is returned; any others are dropped.
      return dataSet.Tables[0];
    }

    public object ExecuteScalar2(string sql)
    {
      object result = null;
      OleDbConnection connection = CreateConnection();
      try
      {
        try
        {
          connection.Open();
          OleDbCommand command = new OleDbCommand(sql, connection);
          result = command.ExecuteScalar();
        }
        catch (Exception ex)
        {
          throw ex;
        }
      }
      finally
      {
        connection.Close();
      }
      return result;
    }

    public OleDbHelper()
    {
      this.connectionString = StringTable.StringLookup.pIFxCpRCA9(23782);
    }
  }
}
