/*
 * Gives one client object all its SQL Server access through Microsoft.Data.SqlClient. It builds or
 * receives a connection string or connection, then runs text commands, stored procedures, scalar
 * lookups, table fills, bulk copies and queued SQL batches. Every data method picks a path by
 * IsManagedConnection. When it is true, the method reuses the single AzureSQLConnection, opening
 * it if needed and closing it afterwards; otherwise it opens a fresh connection from ConStr and
 * disposes it. The query, command and bulk methods catch their failures, append them to MyErrors
 * through AddError, and signal them by a sentinel return (-99, false, null or an empty string)
 * instead of an exception, while the constructors and the connection string builder rethrow. The
 * batch methods read SQLBatch and then set it to null, so AddToBatch calls must come before
 * ExecuteBatchAsOneAsync or ExecuteBatchAsListAsync.
 */
using ctxCore.Models;
using Microsoft.Data.SqlClient;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading.Tasks;

//This is just the equivalent of the application data object. 
//Each client will need one of these to access any data
//I chose not to build this in ctxCore to avoid any need for reference to it
namespace ctxDBS
{
    /// <summary>
    /// Configuration and the error list both live on the instance, so every call made through one
    /// object adds to the same MyErrors.
    /// </summary>
    public class DataFactory
    {
        public DataSet MyDataSet { get; set; }
        /// <summary>
        /// Null until the first AddError call and again after ClearErrors, and ErrorCount treats
        /// null as zero. Only the class can replace the list, but callers reading the property get
        /// the live list.
        /// </summary>
        public List<string> MyErrors { get; private set; }
        //Used for building connection string from nordaTecion object
        public string UserName { get; set; }
        /// <summary>
        /// Together with UserName, this is substituted into the {username} and {password}
        /// placeholders by BuildConnectionStringFromctxCon; nothing else in this class reads either
        /// value.
        /// </summary>
        public string UserPassword { get; set; }
        //Used for defining a connection string
        public string ConStr { get; set; }
        //This is used for creating SQL command batches and returning them

        public List<string> SQLBatch { get; set; }

        //Used to hold a managed connection
        public SqlConnection AzureSQLConnection { get; set; }
        /// <summary>
        /// Set only by CreateAzureSQLConnection and the SqlConnection constructor, and nothing here
        /// sets it back to false. Once a shared connection is in place, ConStr is read again only
        /// if CreateAzureSQLConnection rebuilds that connection.
        /// </summary>
        public bool IsManagedConnection { get; set; }

        #region "Construction and Testing Connection"
        /// <summary>
        /// UserName and UserPassword are assigned before the connection string is built because
        /// BuildConnectionStringFromctxCon reads them from the instance. With con null, ConStr
        /// stays unset and must be supplied later through the property or CreateAzureSQLConnection.
        /// </summary>
        public DataFactory(string uname, string pwd, nordaTecion con = null)
        {
            try
            {
                UserName = uname;
                UserPassword = pwd;
                if (con != null)
                {
                    ConStr = BuildConnectionStringFromctxCon(con);
                }
            }
            catch (Exception ex)
            {
                // The failure is recorded and then rethrown, so construction fails rather than
                // producing a partly configured instance.
                AddError(ex.Message + " in DbfInit");
                throw;
            }


        }
        //Just to enable a Conn string going in instead
        public DataFactory(string ConString, bool MakeDefaultConnection = false)
        {
            try
            {
                // A null, empty or whitespace string leaves ConStr unset and skips the shared
                // connection even when MakeDefaultConnection is true.
                if (!string.IsNullOrWhiteSpace(ConString))
                {
                    ConStr = ConString;
                    if (MakeDefaultConnection)
                    {
                        // Passing an empty string makes CreateAzureSQLConnection keep the ConStr
                        // just assigned and build the shared connection from it, which switches
                        // the instance into managed mode.
                        CreateAzureSQLConnection("");
                    }
                }
            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in DbfInit");
                throw;
            }
        }

        /// <summary>
        /// Adopts an existing connection as the shared one while ConStr stays unset, so this
        /// instance depends entirely on that connection. A null con leaves the instance with
        /// neither a connection nor a connection string.
        /// </summary>
        public DataFactory(SqlConnection con)
        {
            try
            {
                if (con != null)
                {
                    AzureSQLConnection = con;
                    IsManagedConnection = true;
                }
            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in DbfInit");
                throw;
            }

        }
        /// <summary>
        /// An empty newconStr keeps the current ConStr, while a non-empty one replaces it first.
        /// Returns false without touching the existing connection when no usable ConStr remains.
        /// The new SqlConnection starts closed, and the data methods open it on first use. Any
        /// previous AzureSQLConnection reference is replaced.
        /// </summary>
        public bool CreateAzureSQLConnection(string newconStr = "")
        {
            if (!string.IsNullOrEmpty(newconStr))
            {
                ConStr = newconStr;
            }
            if (string.IsNullOrWhiteSpace(ConStr))
            {
                return false;
            }
            AzureSQLConnection = new SqlConnection(ConStr);
            IsManagedConnection = true;
            return true;

        }
        /// <summary>
        /// In managed mode this hands back the shared connection itself, so disposing the result
        /// would affect every later call. Every caller in this class reaches it only when
        /// IsManagedConnection is false and disposes what it gets. On failure the error is recorded
        /// and null is returned.
        /// </summary>
        public SqlConnection GetNewConnection()
        {
            try
            {
                if (IsManagedConnection)
                {
                    return AzureSQLConnection;
                }
                return new SqlConnection(ConStr);
            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in GetNewConnection");
                return null;

            }
        }


        /// <summary>
        /// Looks up a user table (xType 'U') by name in SysObjects and compares the returned name
        /// with tb. Single quotes are doubled, so O'Brien becomes 'O''Brien' inside the literal.
        /// The C# comparison is exact, including case, so the result is true only when the stored
        /// name matches tb character for character. With tb empty, the empty string
        /// GetOneValueAsync returns for no row also equals tb, giving true.
        /// </summary>
        public async Task<bool> DoesTableExistAsync(string tb)
        {
            try
            {
                string sql = "Select name from SysObjects where xType='U' and name = '" + (tb ?? "").Replace("'", "''") + "' order by name";
                string strnme = await GetOneValueAsync(sql);
                if (strnme == tb)
                {
                    return true;

                }
                return false;
            }
            catch (Exception ex)
            {
                // Lookup failures are recorded by GetOneValueAsync itself and arrive here as an
                // empty string, so this catch sees only errors raised in this method.
                AddError(ex.Message + " in DoesTableExist");
                return false;
            }
        }

        /// <summary>
        /// Joins sysobjects to syscolumns on id and returns the table name when a column named fld
        /// belongs to an object named tb. A match is detected by comparing that name with tb, exact
        /// in case. Unlike DoesTableExistAsync, the object type is not filtered, so any object with
        /// columns counts. An empty tb gives true for the same reason as in DoesTableExistAsync.
        /// </summary>
        public async Task<bool> DoesFieldExistAsync(string tb, string fld)
        {
            try
            {
                string sql = "select sysobjects.name from sysobjects, syscolumns where sysobjects.id = syscolumns.id and sysobjects.name = '" + (tb ?? "").Replace("'", "''") + "' and syscolumns.name = '" + (fld ?? "").Replace("'", "''") + "'";
                string rst = await GetOneValueAsync(sql);
                if(rst == tb)
                {
                    return true;

                }
                return false;
            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in DoesTableExist");
                return false;
            }
        }

        /// <summary>
        /// Runs nme as a stored procedure for its side effects only: every parameter is added as
        /// input, and any result set or return value is discarded. Returns true once
        /// ExecuteNonQueryAsync completes, and false after recording any error, including one
        /// raised by the procedure.
        /// </summary>
        public async Task<bool> ctxRunStoredProcAsync(string nme, List<SimpleParam> prms)
        {
            try
            {
                if (IsManagedConnection)
                {
                    using var dc = new SqlCommand(nme, AzureSQLConnection);
                    dc.CommandType = CommandType.StoredProcedure;
                    if (prms != null)
                    {
                        foreach (SimpleParam sp in prms)
                        {
                            // SqlParameter(name, value) infers the SQL type from ParamValue, and a
                            // null ParamValue reaches the server as an unsupplied parameter, not
                            // as SQL NULL.
                            dc.Parameters.Add(new SqlParameter(sp.ParamName, sp.ParamValue));
                        }
                    }
                    // Open throws on a connection that is already open, so the state is checked
                    // first.
                    if (AzureSQLConnection.State != ConnectionState.Open)
                    {
                        AzureSQLConnection.Open();
                    }
                    await dc.ExecuteNonQueryAsync();
                    // Closing instead of disposing keeps the shared SqlConnection object usable
                    // for the next call. An exception before this line skips the Close and leaves
                    // the connection open, which the State checks in later calls tolerate.
                    AzureSQLConnection.Close();

                }
                else
                {
                    using SqlConnection ctConn = GetNewConnection();
                    {
                        // The using declaration above disposes ctConn at the end of the else
                        // block; the extra braces only form a nested scope.
                        using var dc = new SqlCommand(nme, ctConn);
                        dc.CommandType = CommandType.StoredProcedure;
                        if (prms != null)
                        {
                            foreach (SimpleParam sp in prms)
                            {
                                dc.Parameters.Add(new SqlParameter(sp.ParamName, sp.ParamValue));
                            }
                        }
                        if (ctConn.State != ConnectionState.Open)
                        {
                            ctConn.Open();
                        }
                        await dc.ExecuteNonQueryAsync();
                    }
                }
                return true;

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in RunStoredProcAsync");
                return false;
            }
        }

        /// <summary>
        /// Runs 'select 1' to prove the connection opens and answers. In managed mode it opens
        /// without a State check, so the shared connection must be closed beforehand, or Open
        /// throws and the result is false. This is the only synchronous query method in the class.
        /// </summary>
        public bool TestConnection()
        {
            try
            {
                bool bGood = false;
                string strsql = "select 1";

                if (IsManagedConnection)
                {
                    using (SqlCommand sqc = new SqlCommand(strsql, AzureSQLConnection))
                    {
                        AzureSQLConnection.Open();
                        sqc.ExecuteScalar();
                        AzureSQLConnection.Close();
                        bGood = true;

                    }
                }
                else
                {
                    using (SqlConnection msCon = GetNewConnection())
                    {
                        using (SqlCommand sqc = new SqlCommand(strsql, msCon))
                        {
                            msCon.Open();
                            sqc.ExecuteScalar();
                            bGood = true;
                        }

                    }
                }
                return bGood;
            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in TestConnection");
                return false;
            }

        }
        #endregion
        #region "Bulk Insert"
        /// <summary>
        /// Copies every row of dt into the server table named dt.TableName, mapping each column to
        /// a destination column of the same name. The column named idColName is left out, so with
        /// columns Id and Name and idColName 'Id', only Name is copied. Returns 1 on success and
        /// -99 after recording a failure. The non-managed path opens its own connection from ConStr
        /// directly rather than through GetNewConnection.
        /// </summary>
        public async Task<int> DoBulkInsertAsync(DataTable dt, string idColName = "")
        {
            try
            {
                int nret = 0;
                if (IsManagedConnection)
                {
                    if (AzureSQLConnection.State != ConnectionState.Open)
                    {
                        AzureSQLConnection.Open();
                    }
                    using var bc = new SqlBulkCopy(AzureSQLConnection);

                    bc.DestinationTableName = dt.TableName;
                    //Map the columns in the tables
                    foreach (DataColumn dc in dt.Columns)
                    {

                        if (dc.ColumnName != idColName)
                        {
                            // Once any mapping is added, SqlBulkCopy copies only the mapped
                            // columns by name instead of by position, which is what lets idColName
                            // be left out. With the default empty idColName, every column is
                            // mapped.
                            bc.ColumnMappings.Add(dc.ColumnName, dc.ColumnName);
                        }
                    }
                    await bc.WriteToServerAsync(dt);
                    AzureSQLConnection.Close();
                    nret = 1;
                }
                else
                {
                    using (SqlConnection bCon = new SqlConnection(ConStr))
                    {
                        bCon.Open();
                        using var bc = new SqlBulkCopy(bCon);

                        bc.DestinationTableName = dt.TableName;
                        //Map the columns in the tables
                        foreach (DataColumn dc in dt.Columns)
                        {

                            if (dc.ColumnName != idColName)
                            {
                                bc.ColumnMappings.Add(dc.ColumnName, dc.ColumnName);
                            }
                        }
                        await bc.WriteToServerAsync(dt);
                        nret = 1;

                    }
                }
                return nret;

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in DoBuilkInsert");
                return -99;
            }

        }
        #endregion
        #region "Connection String Building"

        /// <summary>
        /// Fills the template in con.ProjectConnectionString by plain text replacement of
        /// {username}, {password}, {db} and {server}. For example, 'Server={server};Database={db}'
        /// with ServerName s1 and DbName d1 becomes 'Server=s1;Database=d1'. Placeholders are
        /// case-sensitive, and a null replacement value removes its placeholder. A null con or
        /// template throws, and the error is recorded and rethrown.
        /// </summary>
        public string BuildConnectionStringFromctxCon(nordaTecion con)
        {
            try
            {
                string str = con.ProjectConnectionString;
                str = str.Replace("{username}", UserName);
                str = str.Replace("{password}", UserPassword);
                str = str.Replace("{db}", con.DbName);
                str = str.Replace("{server}", con.ServerName);
                return str;
            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in BuildConFromCon");
                throw;
            }
        }
        #endregion
        #region "Querying Methods"
        /// <summary>
        /// Runs raw SQL text with no parameters. Returns ExecuteNonQuery's count of affected rows,
        /// -1 for statements that report none, or -99 after recording a failure.
        /// ExecuteBatchAsOneAsync sends its joined batch through here.
        /// </summary>
        public async Task<int> ExecuteCommandSQLAsync(string sql)
        {
            try
            {
                int nret = 0;
                if (IsManagedConnection)
                {
                    using var dc = new SqlCommand(sql, AzureSQLConnection);
                    if (AzureSQLConnection.State != ConnectionState.Open)
                    {
                        AzureSQLConnection.Open();
                    }
                    nret = await dc.ExecuteNonQueryAsync();
                    AzureSQLConnection.Close();


                }
                else
                {
                    using SqlConnection ctConn = GetNewConnection();
                    {
                        using (var dc = new SqlCommand(sql, ctConn))
                        {
                            if (ctConn.State != ConnectionState.Open)
                            {
                                ctConn.Open();
                            }
                            nret = await dc.ExecuteNonQueryAsync();
                        }
                    }
                }
                return nret;

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in ExecuteSQLAysnc");
                return -99;
            }
        }
        /// <summary>
        /// Returns the first column of the first row as text via ToString. No row gives an empty
        /// string, and so does a failure, so callers such as DoesTableExistAsync cannot tell the
        /// two apart without checking ErrorCount. A SQL NULL arrives as DBNull, whose ToString is
        /// also empty.
        /// </summary>
        public async Task<string> GetOneValueAsync(string sql)
        {
            try
            {
                object oret = null;
                if (IsManagedConnection)
                {
                    using var cmd = new SqlCommand(sql, AzureSQLConnection);
                    if (AzureSQLConnection.State != ConnectionState.Open)
                    {
                        AzureSQLConnection.Open();
                    }
                    oret = await cmd.ExecuteScalarAsync();
                    AzureSQLConnection.Close();
                }
                else
                {
                    using SqlConnection ctConn = GetNewConnection();
                    {
                        using (var cmd = new SqlCommand(sql, ctConn))
                        {
                            if (ctConn.State != ConnectionState.Open)
                            {
                                ctConn.Open();
                            }
                            oret = await cmd.ExecuteScalarAsync();
                        }
                    }
                }

                if (oret == null)
                {
                    return "";
                }
                return oret.ToString();
            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in GetOneValueAsync");
                return "";
            }

        }
      
        /// <summary>
        /// Runs a stored procedure and converts the first column of the first row of its first
        /// result set to long. Parameters flagged OutputParam are sent as output, but their values
        /// are not read here; RunStoredProcWithResultFromOutputParam does that. No row gives 0. A
        /// SQL NULL makes Convert.ToInt64 throw and the method return -99, as does any other
        /// failure, so a genuine -99 looks the same and ErrorCount tells them apart.
        /// </summary>
        public async Task<long> RunStoredProcWithIdentityResult(string procName, List<SimpleParam> prms)
        {
            try
            {
                object oret = null;
                if (IsManagedConnection)
                {
                    using var dc = new SqlCommand(procName, AzureSQLConnection);
                    dc.CommandType = CommandType.StoredProcedure;
                    if (prms != null)
                    {
                        SqlParameter sq = null;
                        foreach (SimpleParam sp in prms)
                        {
                            sq = new SqlParameter(sp.ParamName, sp.ParamValue);
                            if (sp.OutputParam)
                            {
                                sq.Direction = ParameterDirection.Output;
                            }
                            else
                            {
                                sq.Direction = ParameterDirection.Input;
                            }
                            dc.Parameters.Add(sq);
                        }
                    }
                    if (AzureSQLConnection.State != ConnectionState.Open)
                    {
                        AzureSQLConnection.Open();
                    }
                    oret = await dc.ExecuteScalarAsync();
                    AzureSQLConnection.Close();

                }
                else
                {
                    using SqlConnection ctConn = GetNewConnection();
                    {
                        using (var dc = new SqlCommand(procName, ctConn))
                        {
                            dc.CommandType = CommandType.StoredProcedure;
                            if (prms != null)
                            {
                                SqlParameter sq = null;
                                foreach (SimpleParam sp in prms)
                                {
                                    sq = new SqlParameter(sp.ParamName, sp.ParamValue);
                                    if (sp.OutputParam)
                                    {
                                        sq.Direction = ParameterDirection.Output;
                                    }
                                    else
                                    {
                                        sq.Direction = ParameterDirection.Input;
                                    }
                                    dc.Parameters.Add(sq);
                                }
                            }
                            if (ctConn.State != ConnectionState.Open)
                            {
                                ctConn.Open();
                            }
                            oret = await dc.ExecuteScalarAsync();
                        }
                    }
                }
                if (oret == null)
                {
                    return 0;
                }
                // Convert.ToInt64 accepts numeric types, such as the decimal that SCOPE_IDENTITY()
                // yields, and numeric strings; a decimal 42 becomes 42L, while a non-numeric
                // string throws and gives -99.
                return Convert.ToInt64(oret);

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in RunStoredProcWithIdentityResult");
                return -99;
            }
        }
        /// <summary>
        /// Follows the same scalar-to-long result rules as RunStoredProcWithIdentityResult, but for
        /// SQL text. The text must itself select the wanted value, for example an insert followed
        /// by a select of SCOPE_IDENTITY(). Output-flagged parameters are sent but never read back.
        /// </summary>
        public async Task<long> RunSQLWithIdentityResult(string sql, List<SimpleParam> prms)
        {
            try
            {
                object oret = null;
                if (IsManagedConnection)
                {
                    using var dc = new SqlCommand(sql, AzureSQLConnection);
                    dc.CommandType = CommandType.Text;
                    dc.CommandText = sql;
                    if (prms != null)
                    {
                        SqlParameter sq = null;
                        foreach (SimpleParam sp in prms)
                        {
                            sq = new SqlParameter(sp.ParamName, sp.ParamValue);
                            if (sp.OutputParam)
                            {
                                sq.Direction = ParameterDirection.Output;
                            }
                            else
                            {
                                sq.Direction = ParameterDirection.Input;
                            }
                            dc.Parameters.Add(sq);
                        }
                    }
                    if (AzureSQLConnection.State != ConnectionState.Open)
                    {
                        AzureSQLConnection.Open();
                    }
                    oret = await dc.ExecuteScalarAsync();
                    AzureSQLConnection.Close();

                }
                else
                {
                    using SqlConnection ctConn = GetNewConnection();
                    {
                        using (var dc = new SqlCommand(sql, ctConn))
                        {
                            dc.CommandType = CommandType.Text;
                            dc.CommandText = sql;
                            if (prms != null)
                            {
                                SqlParameter sq = null;
                                foreach (SimpleParam sp in prms)
                                {
                                    sq = new SqlParameter(sp.ParamName, sp.ParamValue);
                                    if (sp.OutputParam)
                                    {
                                        sq.Direction = ParameterDirection.Output;
                                    }
                                    else
                                    {
                                        sq.Direction = ParameterDirection.Input;
                                    }
                                    dc.Parameters.Add(sq);
                                }
                            }
                            if (ctConn.State != ConnectionState.Open)
                            {
                                ctConn.Open();
                            }
                            oret = await dc.ExecuteScalarAsync();
                        }
                    }
                }
                if (oret == null)
                {
                    return 0;
                }
                return Convert.ToInt64(oret);

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in RunSQLWithIdentityResult");
                return -99;
            }
        }


        /// <summary>
        /// Runs the procedure, then prefers the value of the first parameter whose direction is
        /// Output over the scalar result. With parameters A (input) and B (output) set to 7 by the
        /// procedure, the result is 7 whatever the procedure selects. With no output parameter, the
        /// scalar is used as in RunStoredProcWithIdentityResult. An output left NULL arrives as
        /// DBNull, which Convert.ToInt64 rejects, giving -99.
        /// </summary>
        public async Task<long> RunStoredProcWithResultFromOutputParam(string procName, List<SimpleParam> prms)
        {
            try
            {
                object oret = null;
                if (IsManagedConnection)
                {
                    using var dc = new SqlCommand(procName, AzureSQLConnection);
                    dc.CommandType = CommandType.StoredProcedure;
                    if (prms != null)
                    {
                        SqlParameter sq = null;
                        foreach (SimpleParam sp in prms)
                        {
                            sq = new SqlParameter(sp.ParamName, sp.ParamValue);
                            if (sp.OutputParam)
                            {
                                sq.Direction = ParameterDirection.Output;
                            }
                            else
                            {
                                sq.Direction = ParameterDirection.Input;
                            }
                            dc.Parameters.Add(sq);
                        }
                    }
                    if (AzureSQLConnection.State != ConnectionState.Open)
                    {
                        AzureSQLConnection.Open();
                    }
                    oret = await dc.ExecuteScalarAsync();
                    AzureSQLConnection.Close();
                    //See if there is an output param
                    foreach (SqlParameter sq in dc.Parameters)
                    {
                        if (sq.Direction == ParameterDirection.Output)
                        {
                            oret = sq.Value;
                            break;
                        }
                    }


                }
                else
                {
                    using SqlConnection ctConn = GetNewConnection();
                    {
                        using (var dc = new SqlCommand(procName, ctConn))
                        {
                            dc.CommandType = CommandType.StoredProcedure;
                            if (prms != null)
                            {
                                SqlParameter sq = null;
                                foreach (SimpleParam sp in prms)
                                {
                                    sq = new SqlParameter(sp.ParamName, sp.ParamValue);
                                    if (sp.OutputParam)
                                    {
                                        sq.Direction = ParameterDirection.Output;
                                    }
                                    else
                                    {
                                        sq.Direction = ParameterDirection.Input;
                                    }
                                    dc.Parameters.Add(sq);
                                }
                            }
                            if (ctConn.State != ConnectionState.Open)
                            {
                                ctConn.Open();
                            }
                            oret = await dc.ExecuteScalarAsync();

                            //See if there is an output param
                            foreach (SqlParameter sq in dc.Parameters)
                            {
                                if (sq.Direction == ParameterDirection.Output)
                                {
                                    oret = sq.Value;
                                    break;
                                }
                            }
                        }
                    }
                }
                if (oret == null)
                {
                    return 0;
                }
                return Convert.ToInt64(oret);

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in RunStoredProcWithIdentityResult");
                return -99;
            }
        }

        /// <summary>
        /// Builds a stored-procedure command without a connection and lets DoParamSearchAsync
        /// attach one, fill a table named tbName and return it, or return null on failure. Every
        /// parameter is added as input, so output values are not available through this method.
        /// </summary>
        public async Task<DataTable> GetDataTableFromProcAsync(string procName, string tbName, List<SimpleParam> prms = null)
        {
            try
            {
                DataTable dt = null;
                using var dc = new SqlCommand(procName);

                dc.CommandType = CommandType.StoredProcedure;
                if (prms != null)
                {
                    foreach (SimpleParam sp in prms)
                    {
                        dc.Parameters.Add(new SqlParameter(sp.ParamName, sp.ParamValue));
                    }
                }

                dt = await DoParamSearchAsync(tbName, dc);

                return dt;

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in GetDataTableFromProcAsync");
                return null;
            }
        }
        public async Task<DataTable> GetDataTableFromSQLAsync(string SQL, string tbName, List<SimpleParam> prms)
        {
            try
            {
                DataTable dt = null;
                using var dc = new SqlCommand(SQL);

                dc.CommandType = CommandType.Text;
                if (prms != null)
                {

                    foreach (SimpleParam sp in prms)
                    {
                        dc.Parameters.Add(new SqlParameter(sp.ParamName, sp.ParamValue));
                    }
                }

                dt = await DoParamSearchAsync(tbName, dc);

                return dt;

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in GetDataTableFromProcAsync");
                return null;
            }
        }
        /// <summary>
        /// Attaches the connection the current mode calls for to a command built elsewhere, opens
        /// it asynchronously and fills a new DataTable with the results; the fill itself runs
        /// synchronously. An empty tbname becomes 'ctResults', while a null one throws inside the
        /// try and the method returns null. The adapter is given an already open connection and
        /// leaves it open, so the managed path closes it explicitly.
        /// </summary>
        public async Task<DataTable> DoParamSearchAsync(string tbname, SqlCommand cmd)
        {
            try
            {
                if (tbname.Length < 1)
                {
                    tbname = "ctResults";
                }
                DataTable dt = new DataTable();
                dt.TableName = tbname;
                if (IsManagedConnection)
                {
                    using var da = new SqlDataAdapter(cmd);
                    cmd.Connection = AzureSQLConnection;
                    if (AzureSQLConnection.State != ConnectionState.Open)
                    {
                        await AzureSQLConnection.OpenAsync();
                    }
                    da.Fill(dt);
                    AzureSQLConnection.Close();
                }
                else
                {
                    using SqlConnection ctConn = GetNewConnection();
                    {
                        using (var da = new SqlDataAdapter(cmd))
                        {
                            cmd.Connection = ctConn;
                            if (ctConn.State != ConnectionState.Open)
                            {
                                await ctConn.OpenAsync();
                            }
                            da.Fill(dt);
                        }
                    }

                }
                return dt;

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in DoParamSearchAsync");
                return null;
            }

        }
        /// <summary>
        /// Parameterised form of ExecuteCommandSQLAsync, with the same affected-row result and -99
        /// on failure. Every SimpleParam is added as input.
        /// </summary>
        public async Task<int> ExecuteSQLCommandAsync(string sql, List<SimpleParam> prms)
        {
            try
            {
                int nret = 0;
                if (IsManagedConnection)
                {
                    using var dc = new SqlCommand(sql, AzureSQLConnection);
                    dc.CommandType = CommandType.Text;
                    if (prms != null)
                    {

                        foreach (SimpleParam sp in prms)
                        {
                            dc.Parameters.Add(new SqlParameter(sp.ParamName, sp.ParamValue));
                        }
                    }
                    if (AzureSQLConnection.State != ConnectionState.Open)
                    {
                        AzureSQLConnection.Open();
                    }
                    nret = await dc.ExecuteNonQueryAsync();
                    AzureSQLConnection.Close();

                }
                else
                {
                    using SqlConnection ctConn = GetNewConnection();
                    {
                        using (var dc = new SqlCommand(sql, ctConn))
                        {
                            dc.CommandType = CommandType.Text;
                            if (prms != null)
                            {

                                foreach (SimpleParam sp in prms)
                                {
                                    dc.Parameters.Add(new SqlParameter(sp.ParamName, sp.ParamValue));
                                }
                            }
                            if (ctConn.State != ConnectionState.Open)
                            {
                                ctConn.Open();
                            }
                            nret = await dc.ExecuteNonQueryAsync();
                        }
                    }
                }
                return nret;

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in ExecuteSQLCommandAsync");
                return -99;
            }
        }

        /// <summary>
        /// Runs each statement in order on one opened connection, reusing one command object by
        /// swapping CommandText. It counts statements executed, so three statements give 3
        /// regardless of rows affected. No transaction wraps them: if the second of three fails,
        /// the first stays applied and -99 is returned after recording the error. A null list gives
        /// 0, and an empty list gives 0 after opening the connection.
        /// </summary>
        public async Task<long> ExecuteSQLListAsync(List<string> listSQL)
        {
            try
            {
                if (listSQL == null)
                {
                    return 0;
                }
                long lngret = 0;
                if (IsManagedConnection)
                {
                    using var dc = new SqlCommand();
                    dc.Connection = AzureSQLConnection;
                    if (AzureSQLConnection.State != ConnectionState.Open)
                    {
                        AzureSQLConnection.Open();
                    }
                    dc.CommandType = CommandType.Text;
                    foreach (string sql in listSQL)
                    {
                        dc.CommandText = sql;
                        await dc.ExecuteNonQueryAsync();
                        lngret = lngret + 1;
                    }
                    AzureSQLConnection.Close();
                }
                else
                {
                    using SqlConnection ctConn = GetNewConnection();
                    {
                        using (var dc = new SqlCommand())
                        {
                            dc.Connection = ctConn;
                            if (ctConn.State != ConnectionState.Open)
                            {
                                ctConn.Open();
                            }
                            dc.CommandType = CommandType.Text;
                            foreach (string sql in listSQL)
                            {
                                dc.CommandText = sql;
                                await dc.ExecuteNonQueryAsync();
                                lngret = lngret + 1;
                            }
                        }
                    }
                }
                return lngret;
            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in ExecuteSQLListAsync");
                return -99;
            }
        }
        #endregion
        #region "SQLBatch Handling"
        /// <summary>
        /// Creates the queue on first use and appends sql without any check, so null or empty
        /// entries are queued as given. The batch methods set the queue to null after running it.
        /// </summary>
        public void AddToBatch(string sql)
        {
            try
            {
                if (SQLBatch == null)
                {
                    SQLBatch = new List<string>();
                }
                SQLBatch.Add(sql);
            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in AddToBatch");
            }
        }
        /// <summary>
        /// Joins the queued statements into one command text, each preceded by Environment.NewLine,
        /// so ['A','B'] becomes NewLine+'A'+NewLine+'B', and runs it in a single round trip through
        /// ExecuteCommandSQLAsync. Returns the number of statements joined, 2 in that example, or
        /// -99 when execution failed. Statements that must start their own server batch, such as
        /// CREATE PROCEDURE, need ExecuteBatchAsListAsync instead.
        /// </summary>
        public async Task<long> ExecuteBatchAsOneAsync()
        {
            try
            {
                if (SQLBatch == null)
                {
                    return 0;
                }
                long lngret = 0;
                string strsql = "";
                foreach (string sql in SQLBatch)
                {
                    strsql = strsql + Environment.NewLine + sql;
                    lngret = lngret + 1;
                }
                int nexc = await ExecuteCommandSQLAsync(strsql);
                // ExecuteCommandSQLAsync reports failure by value rather than by exception, so
                // this comparison is the only failure signal. The queue is cleared below even
                // after a failure, and the affected-row count is not returned.
                if (nexc == -99)
                {
                    lngret = nexc;
                }
                SQLBatch = null;
                return lngret;

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in ExecuteBatchAsOneAsync");
                return -99;
            }
        }
        /// <summary>
        /// Sends the queue to ExecuteSQLListAsync, one statement per execution, and returns its
        /// count or -99. The queue is cleared in both cases, so statements that ran before a
        /// failure are not retried and those after it are dropped.
        /// </summary>
        public async Task<long> ExecuteBatchAsListAsync()
        {
            try
            {
                if (SQLBatch == null)
                {
                    return 0;
                }
                long lngret = 0;
                lngret = await ExecuteSQLListAsync(SQLBatch);
                SQLBatch = null;
                return lngret;

            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in ExecuteBatchAsOneAsync");
                return -99;
            }
        }


        #endregion
        #region "Error Handling"

        /// <summary>
        /// When no list exists yet, it adopts errs itself rather than copying it, so the caller's
        /// list and MyErrors become the same object. Otherwise each message is appended in order.
        /// </summary>
        private void AddLotsOfErrors(List<string> errs)
        {
            try
            {
                if (MyErrors == null)
                {
                    MyErrors = errs;
                }
                else
                {
                    foreach (string oops in errs)
                    {
                        MyErrors.Add(oops);
                    }
                }

            }
            catch (Exception)
            {

                throw;
            }
        }

        /// <summary>
        /// Creates MyErrors on first use and appends the message. The data methods' catch blocks
        /// pass the exception text plus a method tag such as ' in GetOneValueAsync'.
        /// </summary>
        private void AddError(string oops)
        {
            try
            {
                if (MyErrors == null)
                {
                    MyErrors = new List<string>();
                }
                MyErrors.Add(oops);

            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns 0 when MyErrors is null. Comparing the count before and after a call is how a
        /// real -99, empty string or 0 result is told apart from a recorded failure.
        /// </summary>
        public int ErrorCount()
        {
            if (MyErrors == null)
            {
                return 0;
            }
            return MyErrors.Count;
        }
        /// <summary>
        /// Drops the list rather than emptying it, so references previously taken from MyErrors
        /// keep their old messages, and the next AddError starts a new list.
        /// </summary>
        public void ClearErrors()
        {
            MyErrors = null;
        }
        #endregion

    }
}
