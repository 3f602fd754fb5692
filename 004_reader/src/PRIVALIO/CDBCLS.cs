/*
 * Keeps one shared SQL Server connection with an optional shared transaction, a second connection
 * for reads outside that transaction, and the connection settings stored in Rconfig.ini in the
 * current directory. Open builds the shared connection lazily from the static settings. On first
 * use it fills them from the ini through GetLink, and falls back to server "Myserver" if no name
 * is found. Sqlcmd, DataReader, ExecuteSQL and Sqlquery all go through Open and attach the current
 * tran to their command. Most failures show a message box and set DataErr instead of throwing, so
 * callers test the returned bool or null.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Text;
using System.Runtime.InteropServices;


namespace PRIVALIO
{
    /// <summary>
    /// CDBCLS 的摘要说明。
    /// </summary>
    public class CDBCLS
    {
        public static bool pressok=false;
        /// <summary>
        /// Shared transaction that Sqlcmd attaches to every command it builds; while it is
        /// non-null, every helper on MyCon runs inside it.
        /// </summary>
        public static SqlTransaction tran=null;
        /// <summary>
        /// Set to true by any helper that hits an error. Only Open clears it, and Sqlcmd calls Open
        /// each time, so it reflects errors since the latest command was built.
        /// </summary>
        public static bool DataErr=false;
        /// <summary>
        /// Shared connection that stays open between calls; only Clear closes it.
        /// </summary>
        private static  SqlConnection MyCon ;

        /// <summary>
        /// Win32 ini-file writer, used by IniWriteValue; GetPrivateProfileString below is the
        /// matching reader, used by IniReadValue.
        /// </summary>
        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);

        [DllImport("kernel32")]
        private static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath);

        /// <summary>
        /// Null until SetConnetString or GetLink fills it; Open treats null as the cue to read the
        /// ini.
        /// </summary>
        public static string ComputerName = null;
        public static string DataBaseName = "reader";
        
        
        /// <summary>
        /// Login defaults. GetLink replaces each one only when the ini holds a non-empty value for
        /// it.
        /// </summary>
        public static string UID="sa";
        public static string PWD = "DB_PASSWORD_PLACEHOLDER";
        /// <summary>
        /// Builds the connection string and also stores all four parts in the static fields, so
        /// later Open and NewDataReader calls reuse them. Example: ("srv","reader","sa","x")
        /// returns "Data Source=srv;Database=reader;User id=sa;PWD=x".
        /// </summary>
        public static string SetConnetString(string ComputerName1, string DataBaseName1
                                                , string UID1, string PWD1 )
        { 
            string     ConnetString="Data Source="+ComputerName1+";Database="+DataBaseName1+";User id="+UID1+";PWD="+PWD1;
	        ComputerName=ComputerName1;
            DataBaseName=DataBaseName1;
	        UID=UID1;
	        PWD=PWD1; 
	        return ConnetString;
        }
        /// <summary>
        /// The connection fields stay assigned but closed, so the next Open or NewDataReader call
        /// sees them as not open and builds new connections.
        /// </summary>
        public static void Clear()
        {
            if (tran != null)
                tran.Dispose();
            if(MyCon!=null)
            {
                MyCon.Close();
                MyCon.Dispose();
            }
            if (Newconnction != null)
            {
                Newconnction.Close();
                Newconnction.Dispose();
            }
        }
        /// <summary>
        /// Returns true only when MyCon exists and reports Open; any exception while reading its
        /// state counts as closed.
        /// </summary>
        private static bool Isopen()
	    {
	        try	
            { 
                if(MyCon==null)
    		 	    return false;
                if (MyCon.State == ConnectionState.Open) 
    		        return true;
            	return false;
            }
            catch ( Exception exc ) 
            {
                 return false;	
            }
        }
        public static bool Open()	
        {
	        DataErr=false;
            try
            { 
		        if(!Isopen())
		        {
                    // If GetLink also finds no server name, the fixed name below is used.
                    if(ComputerName==null)
                        GetLink();
                    if(ComputerName==null)
                        ComputerName="Myserver";
			        MyCon=new SqlConnection(SetConnetString(ComputerName,DataBaseName,UID,PWD));
			        MyCon.Open(); 
		        }
            } 
            catch ( Exception exc ) 
            {
                MessageBox.Show( exc.Message, "Database connection failed   ", MessageBoxButtons.OK, MessageBoxIcon.Stop); 
    			DataErr=true;
    			return false;
            }
			return true;
	    }
        /// <summary>
        /// Open's result is not checked here. If the connection could not be opened,
        /// BeginTransaction throws on the null or closed MyCon, and the catch reports it and leaves
        /// tran null.
        /// </summary>
        public static bool BeginTransactionS()	
        {
	        try
	        {
	            Open();
	            tran=MyCon.BeginTransaction();
	            return true;
	        }
            catch ( Exception exc ) 
            {
                MessageBox.Show( "System busy, please try later   ", "", MessageBoxButtons.OK, MessageBoxIcon.Stop );
    			DataErr=true;
	            tran=null;
	            return false;
            }
	    }
        /// <summary>
        /// Commits the shared transaction if one exists. The tran field keeps its reference
        /// afterwards.
        /// </summary>
        public static void BeginTransactionE()	
        {
	        if(tran!=null)
		        tran.Commit();
	    }
        public static void RollBack()	
        {
	   
	        if(tran!=null)
		        tran.Rollback();
	    } 
        /// <summary>
        /// Builds a command on the shared connection, enlisted in tran (null means no transaction).
        /// If Open failed, the command is still returned, and the error surfaces when it is
        /// executed.
        /// </summary>
        public static SqlCommand Sqlcmd(string	sqlstr)	
        {
		     SqlCommand   mycmd=null;
             try
             {
                 Open(); 
                 mycmd=new SqlCommand(sqlstr,MyCon);
                 mycmd.Transaction=tran;
		     }
             catch ( Exception exc ) 
             {
                MessageBox.Show( exc.Message, "Database connection failed  ", MessageBoxButtons.OK, MessageBoxIcon.Stop);
			    DataErr=true;
			    if(mycmd!=null)
				    mycmd.Dispose();
             }
		    return mycmd;
	    }

        //独立的没有事务的查询。多次使用。
        private static  SqlConnection Newconnction= null;
        /// <summary>
        /// Same test as Isopen, but for the separate read connection.
        /// </summary>
        private static bool NewIsopen()
        {
            try
            {
                if (Newconnction == null)
                    return false;
                if (Newconnction.State == ConnectionState.Open)
                    return true;
            }
            catch (Exception ex)
            {
                return false;
            }
            return false;
        }
        /// <summary>
        /// Runs a query on the separate connection with no transaction. This lets a reader stay
        /// open while MyCon runs other commands. It uses whatever settings are currently in the
        /// static fields, so those must already be filled. Errors from ExecuteReader are not caught
        /// here and reach the caller.
        /// </summary>
        public static SqlDataReader NewDataReader(string sqlstr)
        {
            SqlCommand mycmd = null; ;
            SqlDataReader rs1 = null;
            if (!NewIsopen())
            {
                try
                {
                    Newconnction = new SqlConnection(SetConnetString(ComputerName, DataBaseName, UID, PWD));
                    Newconnction.Open();
                }
                catch (Exception exc)
                {

                    MessageBox.Show(exc.Message, "Database connection failed   ", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    DataErr = true;
                    return null;

                }
            }
            mycmd = new SqlCommand(sqlstr, Newconnction);
            rs1 = mycmd.ExecuteReader();
            // Disposing the command does not close the reader; the caller owns rs1 and must close
            // it before the next call on this connection.
            mycmd.Dispose();
            return rs1;
        }
        /// <summary>
        /// Returns a reader on the shared connection inside tran, or null on failure. A connection
        /// without multiple active result sets allows one open reader, so the caller must close it
        /// before any other helper runs a command on MyCon.
        /// </summary>
        public static SqlDataReader DataReader(string sqlstr)		
        {
             SqlCommand mycmd=null;;
             SqlDataReader rs1=null;
             try
             {
                 mycmd=Sqlcmd(sqlstr);
                 rs1=mycmd.ExecuteReader();
                 mycmd.Dispose();
	         }
             catch ( Exception exc ) 
             {
                 MessageBox.Show( exc.Message, "Database connection failed", MessageBoxButtons.OK,MessageBoxIcon.Stop);
                 DataErr=true;                
                 if(mycmd!=null)
                    mycmd.Dispose();
             }
             if(mycmd!=null)
                    mycmd.Dispose();
             return rs1;
	    }
        /// <summary>
        /// Runs a non-query on the shared connection inside tran. Returns false after showing the
        /// error.
        /// </summary>
        public static bool ExecuteSQL(string sqlstr)		
        {
             SqlCommand mycmd=null;;
             try
             {
                 mycmd=Sqlcmd(sqlstr);
                mycmd.Transaction=tran; 
                 mycmd.ExecuteNonQuery();
             }	
             catch ( Exception exc ) 
             {
                 MessageBox.Show( exc.Message, "", MessageBoxButtons.OK,MessageBoxIcon.Stop);
                 DataErr=true;             
                 if(mycmd!=null)
                    mycmd.Dispose();
                 return false;
             }
    	    if(mycmd!=null)
                mycmd.Dispose();
	        return true;
	    }
        public static bool Sqlquery(string	sql)	//查询。若有输出为真，无输出为假
        {
            // A null reader (an error) also yields false, so an error and an empty result look the
            // same; check DataErr to tell them apart. Only the first row is read.
            SqlDataReader sda=CDBCLS.DataReader(sql);

            if(sda!=null&&sda.Read())
            {
                sda.Dispose();
                return true;
            }
            if(sda!=null)
                sda.Dispose();
            return false;

        }
        /// <summary>
        /// Runs sql1 and, if it succeeded and sql2 is not "", sql2 in one transaction. It commits
        /// only if both succeed. Example: sql1 succeeds and sql2 fails, so RollBack undoes sql1 and
        /// the method returns false.
        /// </summary>
        public static bool SqlCmdtran(string sql1, string sql2)
        {
            bool ok = true;
            if (!BeginTransactionS())
                return false;
            if (!ExecuteSQL(sql1))
                ok = false;
            if (sql2 != "" && ok)
            {
                if (!ExecuteSQL(sql2))
                    ok = false;
            }
            if (ok)
                BeginTransactionE();
            else
                RollBack();
            if (tran != null)
                tran.Dispose();
            return ok;
        }

        #region ini信息的处理

        /// <summary>
        /// The file name is always Rconfig.ini inside the given directory.
        /// </summary>
        private static void IniWriteValue(string Section, string Key,string Value,string inipath) 
        {
            WritePrivateProfileString(Section, Key, Value, inipath+"\\Rconfig.ini");
        }
        /// <summary>
        /// The buffer holds 500 characters, so longer values are cut. A missing key returns the ""
        /// default.
        /// </summary>
        private static string IniReadValue(string Section, string Key, string inipath) 
        {
            StringBuilder temp = new StringBuilder(500);

            int i = GetPrivateProfileString(Section, Key, "",temp, 500, inipath + "\\Rconfig.ini" );
            return temp.ToString();
        }

        /// <summary>
        /// Writes the four settings to the [Server] section without changing the static fields.
        /// Open only reads them back through GetLink while ComputerName is still null.
        /// </summary>
        public static void SaveLink(string ComputerName, string DataBaseName
                                                , string UID, string PWD)
        {
            // CurrentDirectory is the process working directory, so the ini location follows
            // wherever the program was started from.
            string dir = Environment.CurrentDirectory;
            CDBCLS.IniWriteValue("Server", "ComputerName", ComputerName, dir);
            CDBCLS.IniWriteValue("Server", "DataBaseName", DataBaseName, dir);
            CDBCLS.IniWriteValue("Server", "UID", UID, dir);
            CDBCLS.IniWriteValue("Server", "PWD", PWD, dir);
        }
        /// <summary>
        /// Loads each [Server] value into its static field; keys that are missing or empty leave
        /// the current value in place.
        /// </summary>
        public static void GetLink()
        {
            string dir = Environment.CurrentDirectory;
            string val = ""; 
            val = CDBCLS.IniReadValue("Server", "ComputerName", dir);
            if (val != "")
            ComputerName = val;
            val = CDBCLS.IniReadValue("Server", "DataBaseName", dir);
            if (val != "")
                DataBaseName = val;
            val = CDBCLS.IniReadValue("Server", "UID", dir);
            if (val != "")
                UID = val;
            val = CDBCLS.IniReadValue("Server", "PWD", dir);
            if (val != "")
                PWD = val;

        }
        /// <summary>
        /// Writes any section/key pair to the same Rconfig.ini; GetFromini reads one back and
        /// returns "" when it is absent.
        /// </summary>
        public static void SaveToini(string Section, string TypeId, string Col)
        {
            string dir = Environment.CurrentDirectory;
            CDBCLS.IniWriteValue(Section, TypeId, Col, dir);
        }
        public static string GetFromini(string Section, string TypeId )
        {
            string dir = Environment.CurrentDirectory;
            string val = CDBCLS.IniReadValue(Section, TypeId, dir);
            return val;         
        }

        #endregion
    }


}
