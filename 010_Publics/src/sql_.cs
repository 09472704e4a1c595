/*
 * Wraps SQL Server access around one connection string built from a four-element array. Each query
 * method gets a new SqlConnection from GetConn, runs the given SQL text and disposes the
 * connection before returning. GetReader is the exception: its connection stays open until the
 * caller closes the reader. GetTable returns the first result table of a query. BulkCopy writes a
 * DataTable to a named table, showing any error in a message box before rethrowing it.
 */
using System;
using System.Windows.Forms;

using System.Data.SqlClient;
using System.Data;

namespace Publics
{
    /// <summary>
    /// 该类主要完成数据库的操作
    /// </summary>
    public class sql_
    {
        
        public string CONNECTOIN_STRING = ""; //连接字符串
        /// <summary>
        /// 构造函数，初始化连接字符串
        /// </summary>
        /// <param name="arr"></param>
        public sql_(string[] arr)
        {
            // The array needs at least four elements, in the order server, database, user id,
            // password, and each value is wrapped in single quotes.
            CONNECTOIN_STRING = "Data Source='" + arr[0] + "';Initial Catalog='" + arr[1] + "';User Id='" + arr[2] + "';Password='" + arr[3] + "'";
        }

        /// <summary>
        /// 获得一个连接
        /// </summary>
        /// <returns></returns>
        public SqlConnection GetConn()
        {
            // The connection is returned unopened, and a new one is made on every call, so the
            // caller must open and dispose it.
            return new SqlConnection(CONNECTOIN_STRING);
        }

        /// <summary>
        /// 该函数主要完成依据参数执行响应的SQL语句，该函数主要完成的功能有：插入数据、修改数据和删除数据。
        /// </summary>
        /// <param name="sql"></param>
        /// <returns></returns>
        public int ExecSql(string sql)
        {
            SqlConnection conn = null;
            conn = GetConn();
            try
            {
                conn.Open();
                SqlCommand com = new SqlCommand(sql, conn);
                return com.ExecuteNonQuery();
            }
            catch
            {
                throw;
            }
            finally
            {
                // Close and Dispose run only when the connection is not already Closed, so if Open
                // failed, neither call is made.
                if (conn.State != ConnectionState.Closed)
                {
                    conn.Close();
                    conn.Dispose();
                }
            } 
        }

        /// <summary>
        /// 执行一个sql语句并返回SqlReader
        /// </summary>
        /// <param name="sql"></param>
        /// <returns></returns>
        public SqlDataReader GetReader(string sql)
        {
            SqlDataReader sdr = null;
            SqlConnection conn = GetConn();
            conn.Open();
            SqlCommand com = new SqlCommand(sql, conn);
            // With CloseConnection, closing the reader also closes its connection, so the caller
            // must close or dispose the returned reader.
            sdr = (SqlDataReader)com.ExecuteReader(CommandBehavior.CloseConnection);
          
            return sdr;
          
        }

        /// <summary>
        /// 当DataReader打开时将导致无法关闭连接，所以写了这么一个方法来查询得到一张表
        /// </summary>
        /// <param name="sql"></param>
        /// <returns></returns>
        public DataTable GetTable(string sql)
        {
            DataSet ds=new DataSet();
            SqlConnection conn = null;
            try
            {
                conn=GetConn();
                SqlDataAdapter sda = new SqlDataAdapter(sql, conn);
                // Fill opens a closed connection itself and closes it again afterwards, which is
                // why there is no explicit Open here.
                sda.Fill(ds);
            }
            catch
            {
                throw;
            }
            finally
            {
                if (conn != null)
                {
                    conn.Dispose();
                }
            }
            // Only the first result set is returned; a statement that yields no result set leaves
            // Tables empty, and this index then throws.
            return (DataTable)ds.Tables[0];
        }

        /// <summary>
        /// 获取一个Object
        /// </summary>
        /// <param name="sql"></param>
        /// <returns></returns>
        public object GetScal(string sql)
        { 
            object result = null;
            SqlConnection conn = GetConn();
            try
            {
                conn.Open();
                SqlCommand com = new SqlCommand(sql, conn);
                // ExecuteScalar gives the first column of the first row, null when there are no
                // rows, or DBNull.Value for a SQL NULL.
                result = com.ExecuteScalar();
            }
            catch (Exception e)
            {
                throw (e);
            }
            finally
            {
                // This runs even when Open throws; calling Close on an already closed connection
                // does not throw.
                conn.Close();
                conn.Dispose();
            }
            return result;
        }



        /// <summary>
        /// 将DataTable保存到数据库中
        /// </summary>
        /// <param name="TableName"></param>
        /// <param name="dt"></param>
        public void BulkCopy(string TableName, DataTable dt)
        {
            try
            {
                using (SqlBulkCopy bulkCopy = new SqlBulkCopy(CONNECTOIN_STRING))
                {
                    // Rows go to the server in batches of 100, so 250 rows are sent as 100, 100
                    // and 50.
                    bulkCopy.BatchSize = 100;
                    bulkCopy.DestinationTableName = TableName;
                    bulkCopy.WriteToServer(dt);
                }
            }
            catch (Exception ex)
            {
                // The message box is shown first, and the exception is then thrown again, so
                // callers still receive the failure.
                MessageBox.Show(ex.Message);
                throw ex;
            }
        }
    }
}
