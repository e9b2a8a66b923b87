/*
 * Holds shared names and numbers for building database connections: ODBC driver names, OLE DB
 * provider names, SQL Server network library codes, default server ports and access-mode flags.
 * Two enums choose a connection method and a database kind; nothing here holds state or runs code.
 */
using System;
using System.Windows.Forms;
using System.Data.OleDb;


namespace ConnectionConstant
{
    public class ConnectionConstant
    {
        #region Constant Declaration
        public const Int32 cintDefaultTimeOutVal = 60;

        /// <summary>
        /// Each driver name must match the name the ODBC driver manager has registered, character
        /// for character, or looking the driver up by name fails.
        /// </summary>
        public const string cstrExcelDriver = "Microsoft Excel Driver (*.xls)";
        public const string cstrTextDriver = "Microsoft Text Driver (*.txt; *.csv)";
        public const string cstrAccessDriver = "Microsoft Access Driver (*.mdb)";
        public const string cstrSQLDriver = "SQL Server";
        public const string cstrVFPDriver = "Microsoft Visual FoxPro Driver";
        public const string cstrMYSQLODBCDriver = "mySQL";
        public const string cstrORACLEODBCDriver = "Microsoft ODBC for Oracle";

        public const string cstrAccessOLEDBProvider = "Microsoft.Jet.OLEDB.4.0";
        public const string cstrSQLOLEDBProvider = "sqloledb";
        public const string cstrSQLOLEDBODBCProvider = "MSDASQL";
        public const string cstrMYSQLOLEDBProvider = "MySQLProv";
        public const string cstrORACLEOLEDBProvider = "OraOLEDB.Oracle";
        public const string cstrVFPOLEDBProvider = "vfpoledb.1";

        /// <summary>
        /// These codes are the values the SQL Server network library setting takes in a connection
        /// string; the TCP/IP code is the usual one.
        /// </summary>
        public const string cstrNamedPipesProtocol = "dbnmpntw";
        public const string cstrMultiprotocolProtocol = "dbmsrpcn";
        public const string cstrAppleTalkProtocol = "dbmsadsn";
        public const string cstrVIAProtocol = "dbmsgnet";
        public const string cstrSharedMemoryProtocol = "dbmslpcn";
        public const string cstrIPX_SPXProtocol = "dbmsspxn";
        public const string cstrTCP_IPProtocol = "dbmssocn";

        public const Int64 clngMSSQLPortNo = 1433;
        public const Int64 clngMYSQLPortNo = 3306;
        public const Int64 clngOraclePortNo = 1521;

        /// <summary>
        /// The access flags are bit values that combine with OR: ReadWrite 3 is ReadOnly 1 |
        /// WriteOnly 2, ShareDenyExclusive 12 is 4 | 8, and ReadWrite with ShareDenyNone gives 3 |
        /// 16 = 19.
        /// </summary>
        public const Int32 cintAccessReadOnly = 1;
        public const Int32 cintAccessWriteOnly = 2;
        public const Int32 cintAccessReadWrite = 3;
        public const Int32 cintAccessShareDenyRead = 4;
        public const Int32 cintAccessShareDenyWrite = 8;
        public const Int32 cintAccessShareDenyExclusive = 12;
        public const Int32 cintAccessShareDenyNone = 16;

        #endregion

        #region Enumeration

        /// <summary>
        /// NIL is 0, so a field that is never assigned reads as NIL, and the other values are
        /// grouped by database engine.
        /// </summary>
        public enum DBCnnOpt
        {
            NIL=0,

            MS_SQL_OLE_ODBC = 1,
            MS_SQL_OLEDB = 2,
            MS_SQL = 3,
            MS_SQL_CLIENT=4,

            MS_ACCESS = 5,
            MS_ACCESS_OLEDB = 6,

            VFP_DBC = 7,
            VFP_DBF = 8,
            VFP_OLEDB=9,

            MS_EXCEL = 10,
            MS_EXCEL_OLEDB = 11,


            MYSQL_OLEDB = 12,
            MYSQL_ODBC = 13,

            ORACLE_OLEDB = 14,
            ORACLE_ODBC = 15,
            ORACLE_CLIENT = 16,

            DSN=17,
            TEXT=18,

            ODBC=19,
            OLEDB=20
        }



        /// <summary>
        /// The members here take the implicit values 0 to 3, which don't match the DBCnnOpt
        /// numbers, so casting an int from one enum to the other gives the wrong member.
        /// </summary>
        public enum DB_Type
        {
            NIL,
            MS_ACCESS,
            MS_SQL,
            MYSQL
        }


        #endregion
    }
}
