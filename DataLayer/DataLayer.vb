Option Strict On
Option Explicit On

Imports System.Data.SqlClient        'for SQL server connection
Imports System.Data.OleDb   'for OLEDB connection
Imports System.Data.Odbc  'for ODBC connection
Imports System.Data.OracleClient    'for Oracle server connection
Imports System.Windows.Forms

Imports ConnectionConstant.ConnectionConstant
Imports ErrorLogFile
Imports OpenDBConnection

''' <summary>
''' Runs one stored procedure or SQL statement per call against the provider chosen by ConnectDBOpt.
''' A fresh connection is opened and closed inside each call. The methods report failure through
''' LastErr (-1), LastException and ErrorSource instead of throwing. The last command stays on
''' the instance between calls; the collected parameters serve the next ExecSP only.
''' </summary>
Public Class DataLayer
    Implements IDisposable

    '***********************************************************************
    '
    '		Connection.vb : This file implements functions of the executing
    '                      Database command.
    '
    '       Implemented functions are:
    '           Server connection functions: ClassParameters and OpenConnection
    '           1. ClassParameters
    '           For ConnectionConstant.ConnectionConstant.DBCnnOpt = DBCnnOpt.Separate_all
    '               - ShowMSG   -   Display Message on screen
    '               - WriteLog  -   write log to the file
    '               - ErrLogFile -  the file name of the log
    '               - ClearDataTableIfExists - Clear out the datatable if the data exists
    '               - Driver    -   the driver of the Data base
    '               - Provider  -   the provider of the Data base
    '               - ServerName-   the name of the server which contain the database
    '               - UserID    -   the user ID of the Data Base
    '               - UserPassword  -   the password for a user id
    '               - ConnectDB -   the database to be connected
    '               - ConnectionTimeout - the connection timeout value in second
    '               - PortNo    - the port number
    '               - UseIntegratedSecurity - the value to indicate if use integrated security
    '               - PersistSecurity - Persist Security
    '               - UseEncryption - encrypt the communication channel
    '               - Proctocol - The protocol to be used to encrypt the communication channel with server
    '               - UseExclusiveMOde - The Exclusive Mode data to be used to open the database
    '               - OpenMod - The openmode data to be used to open the database
    '               - FileExtension - the file extension of the Microsoft Access database
    '               - strUserDefinedConnectString - Non Standard Connect-String
    '               - AddPrimaryKey - Add primary key to the datatable
    '
    '               - ClassParameters(ShowMSG As Boolean, _
    '                                      WriteLog As Boolean, _
    '                                      ErrLogFile As String, _
    '                                      ClearDataTableIfExists As Boolean, _
    '                                      ConnectDBOpt As DBCnnOpt, _
    '                                      Driver As String, _
    '                                      Provider As String, _
    '                                      ServerName As String, _
    '                                      UserID As String, _
    '                                      UserPassword As String, _
    '                                      ConnectDB As String, _
    '                                      Optional ConnectionTimeout As Integer = 60, _
    '                                      Optional PortNo As Long = 0, _
    '                                      Optional UseIntegratedSecurity As Boolean = True, _
    '                                      Optional PersistSecurity As Boolean = True, _
    '                                      Optional UseEncryption As Boolean = False, _
    '                                      Optional Protocol As String = "", _
    '                                      Optional UseExclusiveMode As Boolean = False, _
    '                                      Optional OpenMode As Integer = 0, _
    '                                      Optional FileExtension As String = "", _
    '                                      Optional UserDefinedConnectString As String = "", _
    '                                      Optional AddPrimaryKey As Boolean = False)
    '
    '           For ConnectionConstant.ConnectionConstant.DBCnnOpt <> DBCnnOpt.Separate_all
    '               - ShowMSG   -   Display Message on screen
    '               - WriteLog  -   write log to the file
    '               - ErrLogFile -  the file name of the log
    '               - ClearDataTableIfExists - Clear out the datatable if the data exists
    '               - Driver    -   the driver of the Data base
    '               - Provider  -   the provider of the Data base
    '               - ServerName-   the name of the server which contain the database
    '               - UserID    -   the user ID of the Data Base
    '               - UserPassword  -   the password for a user id
    '               - ConnectDB -   the database to be connected
    '               - ConnectionTimeout - the connection timeout value in second
    '               - strUserDefinedConnectString - Non Standard Connect-String
    '               - AddPrimaryKey - Add primary key to the datatable
    '
    '               - ClassParameters(ShowMSG As Boolean, _
    '                                               WriteLog As Boolean, _
    '                                               ErrLogFile As String, _
    '                                               ClearDataTableIfExists As Boolean, _
    '                                               ConnectDBOpt As DBCnnOpt, _
    '                                               Driver As String, _
    '                                               Provider As String, _
    '                                               ServerName As String, _
    '                                               UserID As String, _
    '                                               UserPassword As String, _
    '                                               ConnectDB As String, _
    '                                               Optional ConnectionTimeout As Integer = 60, _
    '                                               Optional AddPrimaryKey As Boolean = False)
    '
    '           2. OpenConnection
    '               Sub OpenConnection(cn)
    '
    '           Call SP with parameters:
    '                Call Stored Procedure
    '               1. ExecSP(strProcName As String,
    '                        ByRef intRtnVal As Integer, _
    '                        ByVal blnReturnDataset As Boolean, _
    '                        Optional ByRef dsResult As DataSet = Nothing, _
    '                        Optional strTableName As String = "")
    '
    '               Input parameters
    '               strProcName - the name of the stored procedure
    '               Output:
    '               intRtnVal  - the return value of the stored procedure
    '               blnReturnDataset - True if the result set returns from stored procedure
    '                                  False if the result set does not return from stored procedure
    '               dsResult   - it will be filled with result if blnReturnDataset is True
    '               strTableName   - The table name of the datasets
    '
    '           SQL command
    '               1. ExecSQL(strSQLCmd As String, _
    '                          ByRef intRtnVal As Integer, _
    '                          ByVal blnReturnDataset As Boolean, _
    '                          Optional ByRef dsResult As DataSet = Nothing, _
    '                          Optional strTableName As String = "")
    '
    '               Input parameters
    '               strSQLCmd    - SQL command
    '               Output:
    '               intRtnVal    - the return value of the stored procedure
    '               blnReturnDataset - True if the result set returns from stored procedure
    '                                  False if the result set does not return from stored procedure
    '               dsResult     - it will be filled with result if blnReturnDataset is True
    '               strTableName - table name of the returned datasets.
    '           Methods to Perform Parameterized SQL Commands
    '               1. InputCommandParms(arParms As SqlParameter)
    '               2. InputCommandParms(arParms As SqlParameter())
    '               3. InputCommandParms(arParms As OleDbParameter)
    '               4. InputCommandParms(arParms As OleDbParameter())
    '               5. InputCommandParms(arParms As OdbcParameter)
    '               6. InputCommandParms(arParms As OdbcParameter())
    '               7. InputCommandParms(arParms As OracleParameter)
    '               8. InputCommandParms(arParms As OracleParameter())
    '               Input parameters
    '               arParms     - single parameter to be added to stored procedure
    '               arParms()   - collection of parameters to be added to stored procedure
    '           Output parameters
    '               1. OutputCommandParms(ByRef arParms As SqlParameter)
    '               2. OutputCommandParms(ByRef arParms As SqlParameter())
    '               3. OutputCommandParms(ByRef arParms As OleDbParameter)
    '               4. OutputCommandParms(ByRef arParms As OleDbParameter())
    '               5. OutputCommandParms(ByRef arParms As OdbcParameter)
    '               6. OutputCommandParms(ByRef arParms As OdbcParameter())
    '               7. OutputCommandParms(ByRef arParms As OracleParameter)
    '               8. OutputCommandParms(ByRef arParms As OracleParameter())
    '               Output parameters
    '               arParms     - single parameter for stored procedure
    '               arParms()   - collection of parameters for stored procedure
    '
    '       4. Safety parameters
    '           m_intRtn        -   the return value of each method in this class
    '           m_objException  -   the Exception object
    '
    '***********************************************************************

    '=====================================================================
    ' Constants used in module
    Private Const m_cstrClassName As String = "DataLayer"

    '=====================================================================
    ' Used local variable names
    Private Const m_cintDefaultErrorVal As Integer = 0
    ''' <summary>
    ''' This is the failure code stored in m_intRtn. m_cintDefaultErrorVal (0) means success, and it
    ''' also serves as the zero for the parameter counter.
    ''' </summary>
    Private Const m_cintMaxErrorVal As Integer = -1

    ' Parameters array in form of SqlParameter array
    Private m_ar_MSSQL_Parms() As SqlParameter          'variable this class uses

    ' Parameters array in form of OleDbParameter array
    Private m_ar_OLEDB_Parms() As OleDbParameter        'variable this class uses

    ' Parameters array in form of OdbcParameter array
    Private m_ar_ODBC_Parms() As OdbcParameter        'variable this class uses

    ' Parameters array in form of OracleParameter array
    Private m_ar_ORACLE_Parms() As OracleParameter        'variable this class uses

    ' command object
    Private m_cmd_MSSQL As SqlCommand

    ' command object
    Private m_cmd_OLEDB As OleDbCommand

    ' command object
    Private m_cmd_ODBC As OdbcCommand

    ' command object
    Private m_cmd_ORACLE As OracleCommand

    ' counter for number of parameters added
    Private m_intParmsCnt As Integer

    ' variable to hold the log file name
    Private m_strErrLogFile As String

    ' variable to hold the last return value from call the function
    Private m_intRtn As Integer

    ' variable to hold the connection option data base
    Private m_enumCnnDBOpt As DBCnnOpt

    ' Variable to hold the Driver
    Private m_strDrv As String

    ' Variable to hold server name
    Private m_strSvr As String

    ' Variable to hold the user ID
    Private m_strUsr As String

    ' Variable to hold the password
    Private m_strPwd As String

    ' Variable to hold the Data base name to be connected.
    Private m_strDB As String

    ' Variable to hold the provider
    Private m_strProvider As String

    ' Variable to hold the value of the Encryption
    Private m_blnEncrypt As Boolean

    ' Variable to hold the protocol
    Private m_strProtocol As String

    ' Variable to hold the extension name of MSAccess database
    Private m_strFileExtension As String

    ' Variable to control either to show MSG or not
    Private m_blnShowMSG As Boolean

    ' Variable to write log to file
    Private m_blnWriteLog As Boolean

    ' Variable to hold the Exception object
    Private m_objException As Exception

    ' Connection time out value
    Private m_intCnnTimeOut As Integer

    ' The source of the error
    Private m_strErrorSource As String

    ' Port Number
    Private m_lngPortNo As Long

    ' The value on using integrated security
    Private m_blnIntegratedSecurity As Boolean

    ' The value on using exclusive access
    Private m_blnExclusiveMode As Boolean

    ' OpenMode value
    Private m_intMSAccessOpenMode As Integer

    ' User defined connect string
    Private m_strUserDefinedString As String

    ' Persist Secruity Info value
    Private m_blnPersistSecurity As Boolean

    ' Boolean value for indicate if the given datatable should be cleared even though
    ' no data returned.
    Private m_blnClearDataTable As Boolean

    ' Boolean value for indicate if primary should be add to datatable
    Private m_blnAddPrimaryKey As Boolean

#Region " Class constructor and desctructor "

    '----------------------------------------------------------------------
    ' Purpose: Constructor of the class
    '
    ' Inputs:
    '           ShowMSG As Boolean
    '           WriteLog As Boolean
    '           ErrLogFile As String
    '           ClearDataTableIfExists As Boolean
    '           ConnectDBOpt As DBCnnOpt
    '           Driver As String
    '           Provider As String
    '           ServerName As String
    '           UserID As String 
    '           UserPassword As String
    '           ConnectDB As String
    '           Optional ConnectionTimeout As Integer = 60
    '           Optional PortNo As Long = 0
    '           Optional UseIntegratedSecurity As Boolean = True
    '           Optional PersistSecurity As Boolean = True
    '           Optional UseEncryption As Boolean = False
    '           Optional Protocol As String = ""
    '           Optional UseExclusiveMode As Boolean = False
    '           Optional OpenMode As Integer = 0
    '           Optional FileExtension As String = ""
    '           Optional UserDefinedConnectString As String = ""
    '           Optional AddPrimaryKey As Boolean = False
    '
    ' Returns:
    '----------------------------------------------------------------------
    Public Sub New(ByVal ShowMSG As Boolean, _
                   ByVal WriteLog As Boolean, _
                   ByVal ErrLogFile As String, _
                   ByVal ClearDataTableIfExists As Boolean, _
                   ByVal ConnectDBOpt As DBCnnOpt, _
                   ByVal Driver As String, _
                   ByVal Provider As String, _
                   ByVal ServerName As String, _
                   ByVal UserID As String, _
                   ByVal UserPassword As String, _
                   ByVal ConnectDB As String, _
                   Optional ByVal ConnectionTimeOut As Integer = 60, _
                   Optional ByVal PortNo As Long = 0, _
                   Optional ByVal UseIntegratedSecurity As Boolean = True, _
                   Optional ByVal PersistSecurity As Boolean = True, _
                   Optional ByVal UseEncryption As Boolean = False, _
                   Optional ByVal Protocol As String = "", _
                   Optional ByVal UseExclusiveMode As Boolean = False, _
                   Optional ByVal OpenMode As Integer = 0, _
                   Optional ByVal FileExtension As String = "", _
                   Optional ByVal UserDefinedConnectString As String = "", _
                   Optional ByVal AddPrimaryKey As Boolean = False)

        ' Me.New() must be the first statement of the constructor. It runs InitializeVal, so every
        ' field has its default before the arguments below replace some of them.
        Me.New()

        Const cstrFunctionName As String = "New_All_Separate"

        ' A Nothing string argument makes its Trim call throw. Every assignment after that point
        ' is skipped and keeps its default, and LastErr becomes -1.
        Try
            '-----------------------------------------------------------------------
            ' Assign property to the global variable
            Me.m_blnShowMSG = ShowMSG
            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            Me.m_strErrLogFile = ErrLogFile

            Me.m_blnClearDataTable = ClearDataTableIfExists

            Me.m_enumCnnDBOpt = ConnectDBOpt

            Driver = Driver.Trim()
            Me.m_strDrv = Driver

            Provider = Provider.Trim()
            Me.m_strProvider = Provider

            ServerName = ServerName.Trim()
            Me.m_strSvr = ServerName

            UserID = UserID.Trim()
            Me.m_strUsr = UserID

            UserPassword.Trim()
            Me.m_strPwd = UserPassword

            ConnectDB = ConnectDB.Trim()
            Me.m_strDB = ConnectDB

            ' A timeout of zero or less keeps the default of 30 from InitializeVal. An omitted
            ' argument gives 60.
            If ConnectionTimeOut > 0 Then
                Me.m_intCnnTimeOut = ConnectionTimeOut
            End If

            ' A port of zero or less keeps 0.
            If PortNo > 0 Then
                Me.m_lngPortNo = PortNo
            End If

            Me.m_blnIntegratedSecurity = UseIntegratedSecurity

            Me.m_blnPersistSecurity = PersistSecurity

            Me.m_blnEncrypt = UseEncryption

            Protocol = Protocol.Trim()
            Me.m_strProtocol = Protocol

            Me.m_blnExclusiveMode = UseExclusiveMode

            Me.m_intMSAccessOpenMode = OpenMode

            FileExtension = FileExtension.Trim()
            Me.m_strFileExtension = FileExtension

            UserDefinedConnectString.Trim()
            Me.m_strUserDefinedString = UserDefinedConnectString

            Me.m_blnAddPrimaryKey = AddPrimaryKey

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            ' Any value other than -1 is forced to -1, so a failed construction always shows
            ' LastErr = -1. For example, 0 becomes -1 and -5 becomes -1.
            If (Me.m_intRtn >= m_cintDefaultErrorVal) Or (Me.m_intRtn < m_cintMaxErrorVal) Then
                Me.m_intRtn = m_cintMaxErrorVal
            End If

        End Try

    End Sub

    '----------------------------------------------------------------------
    ' Purpose: Constructor of the class for Separate_known_Database option
    '
    ' Inputs:
    '           ShowMSG As Boolean
    '           ErrLogFile As String
    '           ClearDataTableIfExists As Boolean
    '           ConnectDBOpt As DBCnnOpt
    '           Driver As String
    '           Provider As String
    '           ServerName As String
    '           UserID As String 
    '           UserPassword As String
    '           ConnectDB As String
    '           Optional ConnectionTimeout As Integer = 60
    '           Optional AddPrimaryKey As Boolean = False
    '
    ' Returns:
    '----------------------------------------------------------------------
    Public Sub New(ByVal ShowMSG As Boolean, _
                   ByVal ErrLogFile As String, _
                   ByVal ClearDataTableIfExists As Boolean, _
                   ByVal ConnectDBOpt As DBCnnOpt, _
                   ByVal Driver As String, _
                   ByVal Provider As String, _
                   ByVal ServerName As String, _
                   ByVal UserID As String, _
                   ByVal UserPassword As String, _
                   ByVal ConnectDB As String, _
                   Optional ByVal ConnectionTimeOut As Integer = 60, _
                   Optional ByVal AddPrimaryKey As Boolean = False)

        ' This overload takes no WriteLog argument, so logging stays at the default True set by
        ' InitializeVal.
        Me.New()

        Const cstrFunctionName As String = "New_Separate_Known_Database"

        Try
            '-----------------------------------------------------------------------
            ' Assign property to the global variable
            Me.m_blnShowMSG = ShowMSG

            ErrLogFile = ErrLogFile.Trim()
            Me.m_strErrLogFile = ErrLogFile

            Me.m_blnClearDataTable = ClearDataTableIfExists

            Me.m_enumCnnDBOpt = ConnectDBOpt

            Driver = Driver.Trim()
            Me.m_strDrv = Driver

            Provider = Provider.Trim()
            Me.m_strProvider = Provider

            ServerName = ServerName.Trim()
            Me.m_strSvr = ServerName

            UserID = UserID.Trim()
            Me.m_strUsr = UserID

            UserPassword.Trim()
            Me.m_strPwd = UserPassword

            ConnectDB = ConnectDB.Trim()
            Me.m_strDB = ConnectDB

            If ConnectionTimeOut > 0 Then
                Me.m_intCnnTimeOut = ConnectionTimeOut
            End If

            Me.m_blnAddPrimaryKey = AddPrimaryKey

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            If (Me.m_intRtn >= m_cintDefaultErrorVal) Or (Me.m_intRtn < m_cintMaxErrorVal) Then
                Me.m_intRtn = m_cintMaxErrorVal
            End If

        End Try

    End Sub

    '----------------------------------------------------------------------
    ' Purpose: Constructor of the class for Separate_basic option
    '
    ' Inputs:
    '           ShowMSG As Boolean
    '           WriteLog As Boolean
    '           ErrLogFile As String
    '
    ' Returns:
    '----------------------------------------------------------------------
    Public Sub New(ByVal ShowMSG As Boolean, _
                   ByVal WriteLog As Boolean, _
                   ByVal ErrLogFile As String)

        ' Only the display and logging settings are set here. Connection settings keep their
        ' defaults until ClassParameters or the properties supply them.
        Me.New()

        Const cstrFunctionName As String = "New_Separate_Basic"

        Try
            '-----------------------------------------------------------------------
            ' Assign property to the global variable
            Me.m_blnShowMSG = ShowMSG

            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            Me.m_strErrLogFile = ErrLogFile

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            If (Me.m_intRtn >= m_cintDefaultErrorVal) Or (Me.m_intRtn < m_cintMaxErrorVal) Then
                Me.m_intRtn = m_cintMaxErrorVal
            End If

        End Try

    End Sub

    '----------------------------------------------------------------------
    ' Purpose: Constructor of the class for Separate_basic option with
    '          UserDefinedConnectString
    '
    ' Inputs:
    '           ShowMSG As Boolean
    '           WriteLog As Boolean
    '           ErrLogFile As String
    '           ClearDataTableIfExists As Boolean
    '           UserDefinedConnectString As String
    '           Optional ConnectionTimeout As Integer = 60
    '           Optional AddPrimaryKey As Boolean = False
    '
    ' Returns:
    '----------------------------------------------------------------------
    Public Sub New(ByVal ShowMSG As Boolean, _
                   ByVal WriteLog As Boolean, _
                   ByVal ErrLogFile As String, _
                   ByVal ClearDataTableIfExists As Boolean, _
                   ByVal UserDefinedConnectString As String, _
                   Optional ByVal ConnectionTimeOut As Integer = 60, _
                   Optional ByVal AddPrimaryKey As Boolean = False)

        ' Only the user-defined connect string describes the database here. Driver, server and the
        ' other fields stay empty.
        Me.New()

        Const cstrFunctionName As String = "New_Separate_Basic_UserDefinedConnectString"

        Try
            '-----------------------------------------------------------------------
            ' Assign property to the global variable
            Me.m_blnShowMSG = ShowMSG
            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            Me.m_strErrLogFile = ErrLogFile

            Me.m_blnClearDataTable = ClearDataTableIfExists

            UserDefinedConnectString.Trim()
            Me.m_strUserDefinedString = UserDefinedConnectString

            If ConnectionTimeOut > 0 Then
                Me.m_intCnnTimeOut = ConnectionTimeOut
            End If

            Me.m_blnAddPrimaryKey = AddPrimaryKey

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            If (Me.m_intRtn >= m_cintDefaultErrorVal) Or (Me.m_intRtn < m_cintMaxErrorVal) Then
                Me.m_intRtn = m_cintMaxErrorVal
            End If

        End Try

    End Sub

    '----------------------------------------------------------------------
    ' Purpose: Default constructor of the class
    '
    ' Inputs:
    '
    ' Returns:
    '----------------------------------------------------------------------
    Public Sub New()
        Call InitializeVal()

    End Sub        ' end of the Sub Class_Initialize()

    '----------------------------------------------------------------------
    ' Purpose: Class destructor
    '
    ' Inputs: None
    '
    ' Returns: None
    '----------------------------------------------------------------------
    Public Sub Dispose() Implements System.IDisposable.Dispose
        '----------------------------------------------------------------------
        ' close command
        If m_cmd_MSSQL IsNot Nothing Then
            ' Connections are closed inside each call, so only the command objects are left to
            ' release here.
            m_cmd_MSSQL.Dispose()
        End If
        m_cmd_MSSQL = Nothing

        If m_cmd_OLEDB IsNot Nothing Then
            m_cmd_OLEDB.Dispose()
        End If
        m_cmd_OLEDB = Nothing

        If m_cmd_ODBC IsNot Nothing Then
            m_cmd_ODBC.Dispose()
        End If
        m_cmd_ODBC = Nothing

        If m_cmd_ORACLE IsNot Nothing Then
            m_cmd_ORACLE.Dispose()
        End If
        m_cmd_ORACLE = Nothing

        '----------------------------------------------------------------------
        ' Now turn off property vars.
        Me.m_enumCnnDBOpt = DBCnnOpt.NIL

    End Sub        ' end of the Sub Class_Terminate()

    '----------------------------------------------------------------------
    ' Purpose: Method to initialize underlying data
    '
    ' Inputs: None
    '
    ' Returns: None
    '----------------------------------------------------------------------
    Private Sub InitializeVal()

        '----------------------------------------------------------------------
        ' reset count of parameters to ZERO
        m_intParmsCnt = m_cintDefaultErrorVal

        ' Clear parameters array - for SQL parameter
        m_ar_MSSQL_Parms = Nothing

        ' Clear parameters array - for OleDb parameter
        m_ar_OLEDB_Parms = Nothing

        ' Clear parameters array - for Odbc parameter
        m_ar_ODBC_Parms = Nothing

        ' Clear parameters array - for Oracle parameter
        m_ar_ORACLE_Parms = Nothing

        ' Reset command object - for SQL command object
        m_cmd_MSSQL = Nothing

        ' Reset command object - for OleDb command object
        m_cmd_OLEDB = Nothing

        ' Reset command object - for Odbc command object
        m_cmd_ODBC = Nothing

        ' Reset command object - for Oracle command object
        m_cmd_ORACLE = Nothing

        '----------------------------------------------------------------------
        ' set local variables to default values
        Me.m_strErrLogFile = ""

        ' LastErr starts at 0, so a new instance reports success until something fails.
        Me.m_intRtn = m_cintDefaultErrorVal

        Me.m_enumCnnDBOpt = DBCnnOpt.NIL

        Me.m_strDrv = ""
        Me.m_strSvr = ""
        Me.m_strUsr = ""
        Me.m_strPwd = ""
        Me.m_strDB = ""
        Me.m_strProvider = ""

        Me.m_blnEncrypt = False
        Me.m_strProtocol = ""
        Me.m_strFileExtension = ""

        Me.m_blnShowMSG = False
        ' Logging defaults to on, but nothing is written while the log file name is empty.
        Me.m_blnWriteLog = True
        Me.m_objException = Nothing

        ' This default of 30 is kept whenever a constructor or ClassParameters gets a timeout of
        ' zero or less.
        Me.m_intCnnTimeOut = 30

        Me.m_strErrorSource = ""

        Me.m_lngPortNo = 0

        Me.m_blnIntegratedSecurity = True
        Me.m_blnExclusiveMode = False
        Me.m_intMSAccessOpenMode = 0
        Me.m_strUserDefinedString = ""

        Me.m_blnPersistSecurity = True

        ' This default applies only to constructors that take no ClearDataTableIfExists argument.
        Me.m_blnClearDataTable = True
        Me.m_blnAddPrimaryKey = False

    End Sub

#End Region

#Region " Connection Parameters "

    '----------------------------------------------------------------------
    ' Purpose: Overload method to initialize underlying data
    '
    ' Inputs: ShowMSG As Boolean
    '         WriteLog As Boolean
    '         ErrLogFile As String
    '         ClearDataTableIfExists As Boolean
    '         ConnectDBOpt As DBCnnOpt
    '         Driver As String
    '         Provider As String
    '         ServerName As String
    '         UserID As String
    '         UserPassword As String
    '         ConnectDB As String
    '         Optional ConnectionTimeout As Integer = 60
    '         Optional PortNo As Long = 0
    '         Optional UseIntegratedSecurity As Boolean = True
    '         Optional PersistSecurity As Boolean = True
    '         Optional UseEncryption As Boolean = False
    '         Optional Protocol As String = ""
    '         Optional UseExclusiveMode As Boolean = False
    '         Optional OpenMode As Integer = 0
    '         Optional FileExtension As String = ""
    '         Optional UserDefinedConnectString As String = ""
    '         Optional AddPrimaryKey As Boolean = False
    '
    ' Returns:
    '----------------------------------------------------------------------
    Public Sub ClassParameters(ByVal ShowMSG As Boolean, _
                                ByVal WriteLog As Boolean, _
                                ByVal ErrLogFile As String, _
                                ByVal ClearDataTableIfExists As Boolean, _
                                ByVal ConnectDBOpt As DBCnnOpt, _
                                ByVal Driver As String, _
                                ByVal Provider As String, _
                                ByVal ServerName As String, _
                                ByVal UserID As String, _
                                ByVal UserPassword As String, _
                                ByVal ConnectDB As String, _
                                Optional ByVal ConnectionTimeOut As Integer = 60, _
                                Optional ByVal PortNo As Long = 0, _
                                Optional ByVal UseIntegratedSecurity As Boolean = True, _
                                Optional ByVal PersistSecurity As Boolean = True, _
                                Optional ByVal UseEncryption As Boolean = False, _
                                Optional ByVal Protocol As String = "", _
                                Optional ByVal UseExclusiveMode As Boolean = False, _
                                Optional ByVal OpenMode As Integer = 0, _
                                Optional ByVal FileExtension As String = "", _
                                Optional ByVal UserDefinedConnectString As String = "", _
                                Optional ByVal AddPrimaryKey As Boolean = False)

        ' Unlike the constructors, ClassParameters does not call InitializeVal. Fields it does not
        ' assign keep their earlier values, and LastErr is not reset to 0.
        Const cstrFunctionName As String = "ClassParameters_All_Separate"

        Try
            '-----------------------------------------------------------------------
            ' Assign property to the global variable
            Me.m_blnShowMSG = ShowMSG

            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            Me.m_strErrLogFile = ErrLogFile

            Me.m_blnClearDataTable = ClearDataTableIfExists

            Me.m_enumCnnDBOpt = ConnectDBOpt

            Driver = Driver.Trim()
            Me.m_strDrv = Driver

            Provider = Provider.Trim()
            Me.m_strProvider = Provider

            ServerName = ServerName.Trim()
            Me.m_strSvr = ServerName

            UserID = UserID.Trim()
            Me.m_strUsr = UserID

            UserPassword.Trim()
            Me.m_strPwd = UserPassword

            ConnectDB = ConnectDB.Trim()
            Me.m_strDB = ConnectDB

            ' A timeout of zero or less keeps the current value.
            If ConnectionTimeOut > 0 Then
                Me.m_intCnnTimeOut = ConnectionTimeOut
            End If

            ' A port of zero or less keeps the current value.
            If PortNo > 0 Then
                Me.m_lngPortNo = PortNo
            End If

            Me.m_blnIntegratedSecurity = UseIntegratedSecurity

            Me.m_blnPersistSecurity = PersistSecurity

            Me.m_blnEncrypt = UseEncryption

            Protocol = Protocol.Trim()
            Me.m_strProtocol = Protocol

            Me.m_blnExclusiveMode = UseExclusiveMode

            Me.m_intMSAccessOpenMode = OpenMode

            FileExtension = FileExtension.Trim()
            Me.m_strFileExtension = FileExtension

            UserDefinedConnectString.Trim()
            Me.m_strUserDefinedString = UserDefinedConnectString

            Me.m_blnAddPrimaryKey = AddPrimaryKey

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            ' Any value other than -1 is forced to -1.
            If (Me.m_intRtn >= m_cintDefaultErrorVal) Or (Me.m_intRtn < m_cintMaxErrorVal) Then
                Me.m_intRtn = m_cintMaxErrorVal
            End If

        End Try

    End Sub

    '----------------------------------------------------------------------
    ' Purpose: Overload automaticly initialize and opens the connection
    '          to the Separate_Known_Database option
    '
    ' Inputs: ShowMSG As Boolean
    '         ErrLogFile As String
    '         ClearDataTableIfExists As Boolean
    '         ConnectDBOpt As DBCnnOpt
    '         Driver As String
    '         Provider As String
    '         ServerName As String
    '         UserID As String
    '         UserPassword As String
    '         ConnectDB As String
    '         Optional ConnectionTimeout As Integer = 60
    '         Optional AddPrimaryKey As Boolean = False
    '
    ' Returns:
    '----------------------------------------------------------------------
    Public Sub ClassParameters(ByVal ShowMSG As Boolean, _
                                ByVal ErrLogFile As String, _
                                ByVal ClearDataTableIfExists As Boolean, _
                                ByVal ConnectDBOpt As DBCnnOpt, _
                                ByVal Driver As String, _
                                ByVal Provider As String, _
                                ByVal ServerName As String, _
                                ByVal UserID As String, _
                                ByVal UserPassword As String, _
                                ByVal ConnectDB As String, _
                                Optional ByVal ConnectionTimeOut As Integer = 60, _
                                Optional ByVal AddPrimaryKey As Boolean = False)

        ' WriteLog is not an argument of this overload, so it keeps its current value.
        Const cstrFunctionName As String = "ClassParameters_Separate_Known_Database"

        Try
            '-----------------------------------------------------------------------
            ' Assign property to the global variable
            Me.m_blnShowMSG = ShowMSG

            ErrLogFile = ErrLogFile.Trim()
            Me.m_strErrLogFile = ErrLogFile

            Me.m_blnClearDataTable = ClearDataTableIfExists

            Me.m_enumCnnDBOpt = ConnectDBOpt

            Driver = Driver.Trim()
            Me.m_strDrv = Driver

            Provider = Provider.Trim()
            Me.m_strProvider = Provider

            ServerName = ServerName.Trim()
            Me.m_strSvr = ServerName

            UserID = UserID.Trim()
            Me.m_strUsr = UserID

            UserPassword.Trim()
            Me.m_strPwd = UserPassword

            ConnectDB = ConnectDB.Trim()
            Me.m_strDB = ConnectDB

            If ConnectionTimeOut > 0 Then
                Me.m_intCnnTimeOut = ConnectionTimeOut
            End If

            Me.m_blnAddPrimaryKey = AddPrimaryKey

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            If (Me.m_intRtn >= m_cintDefaultErrorVal) Or (Me.m_intRtn < m_cintMaxErrorVal) Then
                Me.m_intRtn = m_cintMaxErrorVal
            End If

        End Try

    End Sub

    '----------------------------------------------------------------------
    ' Purpose: Overload automaticly initialize and opens the connection
    '          to the Separate_basic option
    '
    ' Inputs: ShowMSG As Boolean
    '         WriteLog As Boolean
    '         ErrLogFile As String
    '
    ' Returns:
    '----------------------------------------------------------------------
    Public Sub ClassParameters(ByVal ShowMSG As Boolean, _
                                ByVal WriteLog As Boolean, _
                                ByVal ErrLogFile As String)

        ' Only these three fields change. Connection settings, the clear flag and the primary-key
        ' flag keep their current values.
        Const cstrFunctionName As String = "ClassParameters_Separate_Basic"

        Try
            '-----------------------------------------------------------------------
            ' Assign property to the global variable
            Me.m_blnShowMSG = ShowMSG

            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            Me.m_strErrLogFile = ErrLogFile

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            If (Me.m_intRtn >= m_cintDefaultErrorVal) Or (Me.m_intRtn < m_cintMaxErrorVal) Then
                Me.m_intRtn = m_cintMaxErrorVal
            End If

        End Try

    End Sub

    '----------------------------------------------------------------------
    ' Purpose: Overload automaticly initialize and opens the connection
    '          to the Separate_basic option with UserDefinedConnectString
    '
    ' Inputs: ShowMSG As Boolean
    '         WriteLog As Boolean
    '         ErrLogFile As String
    '         ClearDataTableIfExists As Boolean
    '         UserDefinedConnectString As String
    '         Optional ConnectionTimeout As Integer = 60
    '         Optional AddPrimaryKey As Boolean = False
    '
    ' Returns:
    '----------------------------------------------------------------------
    Public Sub ClassParameters(ByVal ShowMSG As Boolean, _
                                ByVal WriteLog As Boolean, _
                                ByVal ErrLogFile As String, _
                                ByVal ClearDataTableIfExists As Boolean, _
                                ByVal UserDefinedConnectString As String, _
                                Optional ByVal ConnectionTimeOut As Integer = 60, _
                                Optional ByVal AddPrimaryKey As Boolean = False)

        Const cstrFunctionName As String = "ClassParameters_Separate_Basic_UserDefinedConnectString"

        Try
            '-----------------------------------------------------------------------
            ' Assign property to the global variable
            Me.m_blnShowMSG = ShowMSG
            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            Me.m_strErrLogFile = ErrLogFile

            Me.m_blnClearDataTable = ClearDataTableIfExists

            UserDefinedConnectString.Trim()
            Me.m_strUserDefinedString = UserDefinedConnectString

            If ConnectionTimeOut > 0 Then
                Me.m_intCnnTimeOut = ConnectionTimeOut
            End If

            Me.m_blnAddPrimaryKey = AddPrimaryKey

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            If (Me.m_intRtn >= m_cintDefaultErrorVal) Or (Me.m_intRtn < m_cintMaxErrorVal) Then
                Me.m_intRtn = m_cintMaxErrorVal
            End If

        End Try

    End Sub

#End Region

#Region " Public Property to get or set "
    '--------------------------------------------------------------------------------------------------
    Public WriteOnly Property ErrLogFile() As String
        '----------------------------------------------------------------------
        ' Purpose: WriteOnly Property ErrLogFile()
        '          Sets the file name Exception will be written to
        '
        ' Inputs: String - the file name of the log
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Set(ByVal Value As String)

            'Trim value of incoming
            Value = Value.Trim()

            ' Assigning Nothing makes the Trim call above throw. The setter has no handler, so the
            ' exception reaches the caller.
            Me.m_strErrLogFile = Value

        End Set

    End Property        ' end of the WriteOnly Property ErrLogFile()

    '--------------------------------------------------------------------------------------------------
    Public Property ConnectDBOpt() As DBCnnOpt
        '----------------------------------------------------------------------
        ' Purpose: Property ConnectDBOpt() As DBCnnOpt
        '          Gets the connection options value
        '
        ' Inputs: None
        '
        ' Returns: DBCnnOpt - the connection options
        '----------------------------------------------------------------------
        Get

            Return (Me.m_enumCnnDBOpt)

        End Get

        Set(ByVal Value As DBCnnOpt)
            ' No check is made here. A value that ExecSP and ExecSQL do not list makes both do
            ' nothing.
            Me.m_enumCnnDBOpt = Value

        End Set

    End Property            ' end of the Property ConnectDBOpt() As DBCnnOpt

    '--------------------------------------------------------------------------------------------------
    Public Property Driver() As String
        '----------------------------------------------------------------------
        ' Purpose: Property Driver() As String
        '          Gets the Driver value
        '
        ' Inputs: None
        '
        ' Returns: String - the Driver
        '----------------------------------------------------------------------
        Get

            Return (Me.m_strDrv)

        End Get

        Set(ByVal Value As String)

            'Trim value of incoming
            Value = Value.Trim()

            ' Assigning Nothing makes the Trim call above throw, and the exception reaches the
            ' caller.
            Me.m_strDrv = Value

        End Set

    End Property            ' end of the Property Driver() As String

    '--------------------------------------------------------------------------------------------------
    Public Property ServerName() As String
        '----------------------------------------------------------------------
        ' Purpose: Property ServerName() As String
        '          Gets the name of the server
        '
        ' Inputs: None
        '
        ' Returns: String - the name of the server
        '----------------------------------------------------------------------
        Get

            Return (Me.m_strSvr)

        End Get

        Set(ByVal Value As String)

            'Trim value of incoming
            Value = Value.Trim()

            Me.m_strSvr = Value

        End Set

    End Property            ' end of the Property ServerName() As String

    '--------------------------------------------------------------------------------------------------
    Public Property UserID() As String
        '----------------------------------------------------------------------
        ' Purpose: Property UserID() As String
        '          Gets User ID
        '
        ' Inputs: None
        '
        ' Returns: String - The User ID
        '----------------------------------------------------------------------
        Get

            Return (Me.m_strUsr)

        End Get

        Set(ByVal Value As String)
            'Trim value of incoming
            Value = Value.Trim()
            Me.m_strUsr = Value

        End Set

    End Property            ' end of the Property UserID() As String

    '--------------------------------------------------------------------------------------------------
    Public Property UserPassword() As String
        '----------------------------------------------------------------------
        ' Purpose: Property UserPassword() As String
        '          Gets the user password value.
        '
        ' Inputs: None
        '
        ' Returns: String - the password
        '----------------------------------------------------------------------
        Get

            Return (Me.m_strPwd)

        End Get

        Set(ByVal Value As String)
            'Trim value of incoming
            Value.Trim()
            Me.m_strPwd = Value

        End Set

    End Property            ' end of the Property UserPassword() As String

    '--------------------------------------------------------------------------------------------------
    Public Property ConnectDB() As String
        '----------------------------------------------------------------------
        ' Purpose: Property ConnectDB() As String
        '          Gets the database to be connected.
        '
        ' Inputs: None
        '
        ' Returns: String - the Database to be connected
        '----------------------------------------------------------------------
        Get

            Return (Me.m_strDB)

        End Get

        Set(ByVal Value As String)
            'Trim value of incoming
            Value = Value.Trim()
            Me.m_strDB = Value

        End Set

    End Property            ' end of the Property ConnectDB() As String

    '--------------------------------------------------------------------------------------------------
    Public Property Provider() As String
        '----------------------------------------------------------------------
        ' Purpose: Property Provider() As String
        '          Gets the data connection provider
        '
        ' Inputs: None
        '
        ' Returns: String - the provider
        '----------------------------------------------------------------------
        Get

            Return (Me.m_strProvider)

        End Get

        Set(ByVal Value As String)

            'Trim value of incoming
            Value = Value.Trim()

            Me.m_strProvider = Value

        End Set

    End Property            ' end of the Property Provider() As String

    '--------------------------------------------------------------------------------------------------
    Public Property UseEncryption() As Boolean
        '----------------------------------------------------------------------
        ' Purpose: Property UseEncryption() As Boolean
        '          Gets the value indicating if the communication
        '          channel is encrypted
        '
        ' Inputs: None
        '
        ' Returns: Boolean - the value of the encryption
        '----------------------------------------------------------------------
        Get

            Return (Me.m_blnEncrypt)

        End Get

        Set(ByVal Value As Boolean)
            Me.m_blnEncrypt = Value

        End Set

    End Property            ' end of the Property UseEncryption() As Boolean

    '--------------------------------------------------------------------------------------------------
    Public Property Protocol() As String
        '----------------------------------------------------------------------
        ' Purpose: Property Protocol() As String
        '          Gets the value of the connection protocol
        '          used in the Encryption channel of communication
        '
        ' Inputs: None
        '
        ' Returns: String - the value of protocol
        '----------------------------------------------------------------------
        Get

            Return (Me.m_strProtocol)

        End Get

        Set(ByVal Value As String)
            'Trim value of incoming
            Value = Value.Trim()
            Me.m_strProtocol = Value

        End Set

    End Property            ' end of the Property Protocol() As String

    '--------------------------------------------------------------------------------------------------
    Public Property FileExtension() As String
        '----------------------------------------------------------------------
        ' Purpose: Property FileExtension() As String
        '          Gets the extension name of the Microsoft Access data file
        '
        ' Inputs: None
        '
        ' Returns: String - the file extension
        '----------------------------------------------------------------------
        Get

            Return (Me.m_strFileExtension)

        End Get

        Set(ByVal Value As String)
            'Trim value of incoming
            Value = Value.Trim()
            Me.m_strFileExtension = Value

        End Set

    End Property            ' end of the Property FileExtension() As String

    '--------------------------------------------------------------------------------------------------
    Public ReadOnly Property LastErr() As Integer
        '----------------------------------------------------------------------
        ' Purpose: Property LastErr() As Integer
        '          Gets the last error value return by this class
        '
        ' Inputs: None
        '
        ' Returns: Integer - the last error value return by this class
        '----------------------------------------------------------------------
        Get

            ' 0 means the last operation succeeded and -1 means it failed. After an open, the
            ' value is whatever OpenDBConnection reported as its LastErr.
            Return (Me.m_intRtn)

        End Get

    End Property            ' end of the ReadOnly Property LastErr() As Integer

    '--------------------------------------------------------------------------------------------------
    Public Property ShowMSG() As Boolean
        '----------------------------------------------------------------------
        ' Purpose: Property ShowMSG() As Boolean
        '          Gets the ShowMSG value
        '
        ' Inputs: None
        '
        ' Returns: Boolean - the ShowMSG value
        '----------------------------------------------------------------------
        Get

            Return (Me.m_blnShowMSG)

        End Get

        Set(ByVal Value As Boolean)
            Me.m_blnShowMSG = Value

        End Set

    End Property            ' end of the Property ShowMSG() As Boolean

    '--------------------------------------------------------------------------------------------------
    Public Property WriteLog() As Boolean
        '----------------------------------------------------------------------
        ' Purpose: Property WriteLog() As Boolean
        '          Gets the WriteLog value
        '
        ' Inputs: None
        '
        ' Returns: Boolean - the WriteLog value
        '----------------------------------------------------------------------
        Get

            Return (Me.m_blnWriteLog)

        End Get

        Set(ByVal Value As Boolean)
            Me.m_blnWriteLog = Value

        End Set

    End Property            ' end of the Property WriteLog() As Boolean

    '--------------------------------------------------------------------------------------------------
    Public ReadOnly Property LastException() As Exception
        '----------------------------------------------------------------------
        ' Purpose: ReadOnly Property LastException() As Exception
        '          Gets the last exception caused
        '
        ' Inputs: None
        '
        ' Returns: Exception
        '----------------------------------------------------------------------
        Get

            Return (Me.m_objException)

        End Get

    End Property            ' end of the ReadOnly Property LastException() As Exception

    '--------------------------------------------------------------------------------------------------
    Public Property ConnectionTimeOut() As Integer
        '----------------------------------------------------------------------
        ' Purpose: Property ConnectionTimeOut() As Integer
        '          Gets the ConnectionTimeOut value
        '
        ' Inputs: None
        '
        ' Returns: Integer - The Connection Time Out value
        '----------------------------------------------------------------------
        Get

            Return (Me.m_intCnnTimeOut)

        End Get

        Set(ByVal Value As Integer)
            ' A negative value is ignored and 0 is accepted, while the constructors and
            ' ClassParameters accept only values above 0.
            If Value >= 0 Then
                Me.m_intCnnTimeOut = Value
            End If

        End Set

    End Property            ' end of the Property ConnectionTimeOut() As Integer

    '--------------------------------------------------------------------------------------------------
    Public ReadOnly Property ErrorSource() As String
        '----------------------------------------------------------------------
        ' Purpose: Property ErrorSource() As String
        '          Gets the value of the ErrorSource where the error occurred
        '
        ' Inputs: None
        '
        ' Returns: String - the ErrorSource where the error occurred
        '----------------------------------------------------------------------
        Get

            Return (Me.m_strErrorSource)

        End Get

    End Property            ' end of the Property ErrorSource() As String

    '--------------------------------------------------------------------------------------------------
    Public Property PortNo() As Long
        '----------------------------------------------------------------------
        ' Purpose: Property PortNo() As Long
        '          Gets the value of the PortNo
        '
        ' Inputs: None
        '
        ' Returns: Long - The value of the PortNo
        '----------------------------------------------------------------------
        Get

            Return (Me.m_lngPortNo)

        End Get

        Set(ByVal Value As Long)
            ' Zero and negative values are ignored, so once a port is set it cannot be put back to
            ' 0 through this property.
            If Value > 0 Then
                Me.m_lngPortNo = Value
            End If

        End Set

    End Property            ' end of the Property PortNo() As Long

    '--------------------------------------------------------------------------------------------------
    Public Property UseIntegratedSecurity() As Boolean
        '----------------------------------------------------------------------
        ' Purpose: Property UseIntegratedSecurity() As Boolean
        '          Gets the value of the UseIntegatedSecurity
        '
        ' Inputs: None
        '
        ' Returns: Boolean - The value of the UseIntegatedSecurity
        '----------------------------------------------------------------------
        Get

            Return (Me.m_blnIntegratedSecurity)

        End Get

        Set(ByVal Value As Boolean)
            Me.m_blnIntegratedSecurity = Value

        End Set

    End Property            ' end of the Property UseIntegratedSecurity() As Boolean

    '--------------------------------------------------------------------------------------------------
    Public Property UseExclusiveMode() As Boolean
        '----------------------------------------------------------------------
        ' Purpose: Property UseExclusiveMode() As Boolean
        '          Gets the value of the UseExclusiveMode
        '
        ' Inputs: None
        '
        ' Returns: Boolean - The value of the UseExclusiveMode
        '----------------------------------------------------------------------
        Get

            Return (Me.m_blnExclusiveMode)

        End Get

        Set(ByVal Value As Boolean)
            Me.m_blnExclusiveMode = Value

        End Set

    End Property            ' end of the Property UseExclusiveMode() As Boolean

    '--------------------------------------------------------------------------------------------------
    Public Property OpenMode() As Integer
        '----------------------------------------------------------------------
        ' Purpose: Property OpenMode() As Integer
        '          Gets the value of the OpenMode
        '
        ' Inputs: None
        '
        ' Returns: Integer - The value of the OpenMode
        '----------------------------------------------------------------------
        Get

            Return (Me.m_intMSAccessOpenMode)

        End Get

        Set(ByVal Value As Integer)
            Me.m_intMSAccessOpenMode = Value

        End Set

    End Property            ' end of the Property OpenMode() As Integer

    '--------------------------------------------------------------------------------------------------
    Public Property UserDefinedConnectString() As String
        '----------------------------------------------------------------------
        ' Purpose: Property UserDefinedConnectString() As String
        '          Gets the value of the UserDefinedConnectString
        '
        ' Inputs: None
        '
        ' Returns: String - The value of the UserDefinedConnectString
        '----------------------------------------------------------------------
        Get

            Return (Me.m_strUserDefinedString)

        End Get

        Set(ByVal Value As String)

            'Trim value of incoming
            Value.Trim()

            Me.m_strUserDefinedString = Value

        End Set

    End Property            ' end of the Property UserDefinedConnectString() As String

    '--------------------------------------------------------------------------------------------------
    Public Property PersistSecurityInfo() As Boolean
        '----------------------------------------------------------------------
        ' Purpose: Property PersistSecurityInfo() As Boolean
        '          Gets the value of the PersistSecurityInfo
        '
        ' Inputs: None
        '
        ' Returns: Boolean - The value of the PersistSecurityInfo
        '----------------------------------------------------------------------
        Get

            Return (Me.m_blnPersistSecurity)

        End Get

        Set(ByVal Value As Boolean)
            Me.m_blnPersistSecurity = Value

        End Set

    End Property            ' end of the Property PersistSecurityInfo() As Boolean

    '--------------------------------------------------------------------------------------------------
    Public Property AddPrimaryKey() As Boolean
        '----------------------------------------------------------------------
        ' Purpose: Property AddPrimaryKey() As Boolean
        '          Gets the value of AddPrimaryKey
        '
        ' Inputs: None
        '
        ' Returns: Boolean - The value of the AddPrimaryKey
        '----------------------------------------------------------------------
        Get

            Return (Me.m_blnAddPrimaryKey)

        End Get

        Set(ByVal Value As Boolean)
            ' When True, Fill runs with MissingSchemaAction.AddWithKey, so new tables get the key
            ' information from the source.
            Me.m_blnAddPrimaryKey = Value

        End Set

    End Property            ' end of the Property AddPrimaryKey() As Boolean

#End Region

#Region "Method to Store ARRAY parameter."

    '--------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------
    Public Sub InputCommandParms(ByVal arParms As SqlParameter)
        '----------------------------------------------------------------------
        ' Purpose: Method for adding a single parameter
        '           to stored procedure
        '
        ' Inputs: arParms  As SqlParameter   - parameter
        '         arParms  As OleDbParameter - parameter
        '         arParms  As OdbcParameter  - parameter
        '         arParms  As OracleParameter - parameter
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Const cstrFunctionName As String = "InputCommandParms_MSSQL"

        ' m_intParmsCnt is a single counter shared by all four provider arrays. ResizeArray sets
        ' it to the size of the array being added to, so it is then that array's next free slot.
        Try
            ' increase array
            ResizeArray(m_ar_MSSQL_Parms)

            ' add parameter
            m_ar_MSSQL_Parms(m_intParmsCnt) = arParms

            ' increment parameter counter
            m_intParmsCnt = m_intParmsCnt + 1
        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub InputCommandParms_MSSQL(ByVal arParms As Object)

    '--------------------------------------------------------------------------------------------------
    Public Sub InputCommandParms(ByVal arParms As OleDbParameter)
        '----------------------------------------------------------------------
        ' Purpose: Method for adding a single parameter
        '           to stored procedure
        '
        ' Inputs: arParms  As SqlParameter   - parameter
        '         arParms  As OleDbParameter - parameter
        '         arParms  As OdbcParameter  - parameter
        '         arParms  As OracleParameter - parameter
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Const cstrFunctionName As String = "InputCommandParms_OLEDB"

        Try
            ' increase array
            ResizeArray(m_ar_OLEDB_Parms)

            ' add parameter
            m_ar_OLEDB_Parms(m_intParmsCnt) = arParms

            ' increment parameter counter
            m_intParmsCnt = m_intParmsCnt + 1
        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub InputCommandParms_OLEDB(ByVal arParms As Object)

    '--------------------------------------------------------------------------------------------------
    Public Sub InputCommandParms(ByVal arParms As OdbcParameter)
        '----------------------------------------------------------------------
        ' Purpose: Method for adding a single parameter
        '           to stored procedure
        '
        ' Inputs: arParms  As SqlParameter   - parameter
        '         arParms  As OleDbParameter - parameter
        '         arParms  As OdbcParameter  - parameter
        '         arParms  As OracleParameter - parameter
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Const cstrFunctionName As String = "InputCommandParms_ODBC"

        Try
            ' increase array
            ResizeArray(m_ar_ODBC_Parms)

            ' add parameter
            m_ar_ODBC_Parms(m_intParmsCnt) = arParms

            ' increment parameter counter
            m_intParmsCnt = m_intParmsCnt + 1

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub InputCommandParms_ODBC(ByVal arParms As Object)

    '--------------------------------------------------------------------------------------------------
    Public Sub InputCommandParms(ByVal arParms As OracleParameter)
        '----------------------------------------------------------------------
        ' Purpose: Method for adding a single parameter
        '           to stored procedure
        '
        ' Inputs: arParms  As SqlParameter   - parameter
        '         arParms  As OleDbParameter - parameter
        '         arParms  As OdbcParameter  - parameter
        '         arParms  As OracleParameter - parameter
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Const cstrFunctionName As String = "InputCommandParms_ORACLE"

        Try
            ' increase array
            ResizeArray(m_ar_ORACLE_Parms)

            ' add parameter
            m_ar_ORACLE_Parms(m_intParmsCnt) = arParms

            ' increment parameter counter
            m_intParmsCnt = m_intParmsCnt + 1
        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub InputCommandParms_ORACLE(ByVal arParms As Object)

    '--------------------------------------------------------------------------------------------------
    Public Sub InputCommandParms(ByVal arParms() As SqlParameter)
        '----------------------------------------------------------------------
        ' Purpose: Method for adding an array of parameters
        '
        ' Inputs: arParms  As SqlParameter()   - parameter
        '         arParms  As OleDbParameter() - parameter
        '         arParms  As OdbcParameter()  - parameter
        '         arParms  As OracleParameter() - parameter
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Dim intAddCnt As Integer = 0 ' increment counter
        Dim intCtr As Integer = 0

        Const cstrFunctionName As String = "InputCommandParms_MSSQL()"

        Try
            ' find out how much we are going to be increasing by
            intAddCnt = arParms.GetLength(0)

            ' increase the array
            ResizeArray(m_ar_MSSQL_Parms, intAddCnt)

            ' add parameters
            For intCtr = LBound(arParms) To UBound(arParms)
                ' The slots from m_intParmsCnt onward exist only because of the resize above, so
                ' the resize has to come first. The counter grows by one for each copied element.
                m_ar_MSSQL_Parms(m_intParmsCnt) = arParms(intCtr)
                m_intParmsCnt = m_intParmsCnt + 1
            Next

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub    ' end of the Sub InputCommandParms_MSSQL(ByVal arParms() As Object)

    '--------------------------------------------------------------------------------------------------
    Public Sub InputCommandParms(ByVal arParms() As OleDbParameter)
        '----------------------------------------------------------------------
        ' Purpose: Method for adding an array of parameters
        '
        ' Inputs: arParms  As SqlParameter()   - parameter
        '         arParms  As OleDbParameter() - parameter
        '         arParms  As OdbcParameter()  - parameter
        '         arParms  As OracleParameter() - parameter
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Dim intAddCnt As Integer = 0 ' increment counter
        Dim intCtr As Integer = 0

        Const cstrFunctionName As String = "InputCommandParms_OLEDB()"

        Try
            ' find out how much we are going to be increasing by
            intAddCnt = arParms.GetLength(0)

            ' increase the array
            ResizeArray(m_ar_OLEDB_Parms, intAddCnt)

            ' add parameters
            For intCtr = LBound(arParms) To UBound(arParms)
                ' The slots from m_intParmsCnt onward exist only because of the resize above, so
                ' the resize has to come first. The counter grows by one for each copied element.
                m_ar_OLEDB_Parms(m_intParmsCnt) = arParms(intCtr)
                m_intParmsCnt = m_intParmsCnt + 1
            Next

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub    ' end of the Sub InputCommandParms_OLEDB(ByVal arParms() As Object)

    '--------------------------------------------------------------------------------------------------
    Public Sub InputCommandParms(ByVal arParms() As OdbcParameter)
        '----------------------------------------------------------------------
        ' Purpose: Method for adding an aray of parameters
        '
        ' Inputs: arParms  As SqlParameter   - parameter
        '         arParms  As OleDbParameter - parameter
        '         arParms  As OdbcParameter  - parameter
        '         arParms  As OracleParameter - parameter
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Dim intAddCnt As Integer = 0 ' increment counter
        Dim intCtr As Integer = 0

        Const cstrFunctionName As String = "InputCommandParms_ODBC()"

        Try
            ' find out how much we are going to be increasing by
            intAddCnt = arParms.GetLength(0)

            ' increase the array
            ResizeArray(m_ar_ODBC_Parms, intAddCnt)

            ' add parameters
            For intCtr = LBound(arParms) To UBound(arParms)
                ' The slots from m_intParmsCnt onward exist only because of the resize above, so
                ' the resize has to come first. The counter grows by one for each copied element.
                m_ar_ODBC_Parms(m_intParmsCnt) = arParms(intCtr)
                m_intParmsCnt = m_intParmsCnt + 1
            Next

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub    ' end of the Sub InputCommandParms_ODBC(ByVal arParms() As Object)

    '--------------------------------------------------------------------------------------------------
    Public Sub InputCommandParms(ByVal arParms() As OracleParameter)
        '----------------------------------------------------------------------
        ' Purpose: Method for adding an aray of parameters
        '
        ' Inputs: arParms  As SqlParameter   - parameter
        '         arParms  As OleDbParameter - parameter
        '         arParms  As OdbcParameter  - parameter
        '         arParms  As OracleParameter - parameter
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Dim intAddCnt As Integer = 0 ' increment counter
        Dim intCtr As Integer = 0

        Const cstrFunctionName As String = "InputCommandParms_ORACLE()"

        Try
            ' find out how much we are going to be increasing by
            intAddCnt = arParms.GetLength(0)

            ' increase the array
            ResizeArray(m_ar_ORACLE_Parms, intAddCnt)

            ' add parameters
            For intCtr = LBound(arParms) To UBound(arParms)
                ' The slots from m_intParmsCnt onward exist only because of the resize above, so
                ' the resize has to come first. The counter grows by one for each copied element.
                m_ar_ORACLE_Parms(m_intParmsCnt) = arParms(intCtr)
                m_intParmsCnt = m_intParmsCnt + 1
            Next

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub    ' end of the Sub InputCommandParms_ORACLE(ByVal arParms() As Object)

    '----------------------------------------------------------------------
    Public Property ClearDataTableIfExists() As Boolean
        '----------------------------------------------------------------------
        ' Purpose: Property ClearDataTableIfExists() As Boolean
        '          Gets the DLL should clear the datain the data table and
        '          fill it with the returned data
        '
        ' Inputs: None
        '
        ' Returns: Boolean - True if the data table and returned data should be
        '                    cleared
        '----------------------------------------------------------------------
        Get

            Return (Me.m_blnClearDataTable)

        End Get

        Set(ByVal Value As Boolean)

            ' When True, a named table that already exists is emptied before it is filled. When
            ' False, the returned rows are added to the rows already there.
            Me.m_blnClearDataTable = Value

        End Set

    End Property

    '--------------------------------------------------------------------------------------------------

    Private Sub ResizeArray(ByRef arParms() As SqlParameter, Optional ByVal intSize As Integer = 1)
        '----------------------------------------------------------------------
        ' Purpose: Method to increase the size of an array
        '
        ' Inputs: arParms()   - an ARRAY of parameters
        '         intSize     - increment value
        '
        ' Returns:
        '----------------------------------------------------------------------
        Dim tempArray() As SqlParameter = Nothing ' a temporary array
        Dim intIdx As Integer = 0

        Const cstrFunctionName As String = "ResizeArray_MSSQL"

        Try
            ' The counter is shared by the four arrays, so it first takes this array's size.
            If (arParms Is Nothing) Then
                m_intParmsCnt = m_cintDefaultErrorVal
            Else
                m_intParmsCnt = arParms.Length
            End If

            ' nothing has been copied to the array yet 
            If (m_intParmsCnt = 0) Then

                ' we just need to resize the array to hold new parameters.
                ReDim arParms(intSize - 1)
                ' When nothing has been counted yet, the array is simply sized to intSize slots,
                ' and anything it held before is dropped. An intSize of 0 gives a zero-length
                ' array.
                Exit Sub

            End If

            ' Copy the current array into a temporary array of 
            ' the correct type.
            ReDim tempArray(m_intParmsCnt - 1)
            ' ReDim without Preserve throws away the old contents, so the current entries go into
            ' tempArray first. With m_intParmsCnt = 2 and intSize = 3, slots 0..1 are copied out,
            ' the array is redimensioned to 0..4, and slots 0..1 are copied back. Slots 2..4 are
            ' left for the caller to fill.
            For intIdx = LBound(arParms) To UBound(arParms)
                tempArray(intIdx) = arParms(intIdx)
            Next

            ' Resize the original array and copy in the values
            ' from the temporary array.
            ReDim arParms(m_intParmsCnt + intSize - 1)
            For intIdx = LBound(tempArray) To UBound(tempArray)
                arParms(intIdx) = tempArray(intIdx)
            Next

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally
            tempArray = Nothing

        End Try

    End Sub        ' end of the Sub ResizeArray_MSSQL(ByRef arParms() As Object, ByVal intSize As Integer)

    '--------------------------------------------------------------------------------------------------
    Private Sub ResizeArray(ByRef arParms() As OleDbParameter, Optional ByVal intSize As Integer = 1)
        '----------------------------------------------------------------------
        ' Purpose: Method to increase the size of an array
        '
        ' Inputs: arParms()   - an ARRAY of parameters
        '         intSize     - increment value
        '
        ' Returns:
        '----------------------------------------------------------------------
        Dim tempArray() As OleDbParameter = Nothing ' a temporary array
        Dim intIdx As Integer = 0

        Const cstrFunctionName As String = "ResizeArray_OLEDB"

        Try
            ' The counter is shared by the four arrays, so it first takes this array's size.
            If (arParms Is Nothing) Then
                m_intParmsCnt = m_cintDefaultErrorVal
            Else
                m_intParmsCnt = arParms.Length
            End If

            ' nothing has been copied to the array yet 
            If (m_intParmsCnt = 0) Then

                ' we just need to resize the array to hold new parameters.
                ReDim arParms(intSize - 1)
                Exit Sub

            End If

            ' Copy the current array into a temporary array of 
            ' the correct type.
            ReDim tempArray(m_intParmsCnt - 1)
            For intIdx = LBound(arParms) To UBound(arParms)
                tempArray(intIdx) = arParms(intIdx)
            Next

            ' Resize the original array and copy in the values
            ' from the temporary array.
            ReDim arParms(m_intParmsCnt + intSize - 1)
            For intIdx = LBound(tempArray) To UBound(tempArray)
                arParms(intIdx) = tempArray(intIdx)
            Next

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally
            tempArray = Nothing

        End Try

    End Sub        ' end of the Sub ResizeArray_OLEDB(ByRef arParms() As Object, ByVal intSize As Integer)

    '--------------------------------------------------------------------------------------------------
    Private Sub ResizeArray(ByRef arParms() As OdbcParameter, Optional ByVal intSize As Integer = 1)
        '----------------------------------------------------------------------
        ' Purpose: Method to increase the size of an array
        '
        ' Inputs: arParms()   - an ARRAY of parameters
        '         intSize     - increment value
        '
        ' Returns:
        '----------------------------------------------------------------------
        Dim tempArray() As OdbcParameter = Nothing ' a temporary array
        Dim intIdx As Integer = 0

        Const cstrFunctionName As String = "ResizeArray_ODBC"

        Try
            ' The counter is shared by the four arrays, so it first takes this array's size.
            If (arParms Is Nothing) Then
                m_intParmsCnt = m_cintDefaultErrorVal
            Else
                m_intParmsCnt = arParms.Length
            End If

            ' nothing has been copied to the array yet 
            If (m_intParmsCnt = 0) Then

                ' we just need to resize the array to hold new parameters.
                ReDim arParms(intSize - 1)
                Exit Sub

            End If

            ' Copy the current array into a temporary array of 
            ' the correct type.
            ReDim tempArray(m_intParmsCnt - 1)
            For intIdx = LBound(arParms) To UBound(arParms)
                tempArray(intIdx) = arParms(intIdx)
            Next

            ' Resize the original array and copy in the values
            ' from the temporary array.
            ReDim arParms(m_intParmsCnt + intSize - 1)
            For intIdx = LBound(tempArray) To UBound(tempArray)
                arParms(intIdx) = tempArray(intIdx)
            Next

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally
            tempArray = Nothing

        End Try

    End Sub        ' end of the Sub ResizeArray_ODBC(ByRef arParms() As Object, ByVal intSize As Integer)

    '--------------------------------------------------------------------------------------------------
    Private Sub ResizeArray(ByRef arParms() As OracleParameter, Optional ByVal intSize As Integer = 1)
        '----------------------------------------------------------------------
        ' Purpose: Method to increase the size of an array
        '
        ' Inputs: arParms()   - an ARRAY of parameters
        '         intSize     - increment value
        '
        ' Returns:
        '----------------------------------------------------------------------
        Dim tempArray() As OracleParameter = Nothing ' a temporary array
        Dim intIdx As Integer = 0

        Const cstrFunctionName As String = "ResizeArray_ORACLE"

        Try
            ' The counter is shared by the four arrays, so it first takes this array's size.
            If (arParms Is Nothing) Then
                m_intParmsCnt = m_cintDefaultErrorVal
            Else
                m_intParmsCnt = arParms.Length
            End If

            ' nothing has been copied to the array yet 
            If (m_intParmsCnt = 0) Then

                ' we just need to resize the array to hold new parameters.
                ReDim arParms(intSize - 1)
                Exit Sub

            End If

            ' Copy the current array into a temporary array of 
            ' the correct type.
            ReDim tempArray(m_intParmsCnt - 1)
            For intIdx = LBound(arParms) To UBound(arParms)
                tempArray(intIdx) = arParms(intIdx)
            Next

            ' Resize the original array and copy in the values
            ' from the temporary array.
            ReDim arParms(m_intParmsCnt + intSize - 1)
            For intIdx = LBound(tempArray) To UBound(tempArray)
                arParms(intIdx) = tempArray(intIdx)
            Next

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally
            tempArray = Nothing

        End Try

    End Sub        ' end of the Sub ResizeArray_ORACLE(ByRef arParms() As Object, ByVal intSize As Integer)

    '--------------------------------------------------------------------------------------------------

    Private Sub PopulateOutputParms(ByVal cmd As SqlCommand)
        '----------------------------------------------------------------------
        ' Purpose: populate our output parms with values from sp
        '
        ' Inputs: cmd     - object
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Dim intIdx As Integer = 0

        Const cstrFunctionName As String = "PopulateOutputParms_MSSQL"

        Try
            '----------------------------------------------------------------------
            ' Transfer all the parameters
            If m_ar_MSSQL_Parms IsNot Nothing Then
                ' The cmd argument is not read. Values come from m_cmd_MSSQL, which the caller has
                ' just executed.
                For intIdx = LBound(m_ar_MSSQL_Parms) To UBound(m_ar_MSSQL_Parms)

                    ' Only parameters with direction Output are refreshed here. InputOutput and
                    ' ReturnValue entries are left as the command holds them. Each value is looked
                    ' up on the command by ParameterName, so the names in the array must match
                    ' those on the command.
                    If (m_ar_MSSQL_Parms(intIdx).Direction = ParameterDirection.Output) Then
                        m_ar_MSSQL_Parms(intIdx).Value = m_cmd_MSSQL.Parameters(m_ar_MSSQL_Parms(intIdx).ParameterName).Value

                    End If
                Next
            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub PopulateOutputParms_MSSQL(ByVal cmd As Object)

    '--------------------------------------------------------------------------------------------------
    Private Sub PopulateOutputParms(ByVal cmd As OleDbCommand)
        '----------------------------------------------------------------------
        ' Purpose: populate our output parms with values from sp
        '
        ' Inputs: cmd     - object
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Dim intIdx As Integer = 0
        Const cstrFunctionName As String = "PopulateOutputParms_OLEDB"

        Try
            '----------------------------------------------------------------------
            ' Transfer all the parameters
            If m_ar_OLEDB_Parms IsNot Nothing Then
                ' The cmd argument is not read. Values come from m_cmd_OLEDB.
                For intIdx = LBound(m_ar_OLEDB_Parms) To UBound(m_ar_OLEDB_Parms)

                    ' Only parameters with direction Output are refreshed here, matched to the
                    ' command by ParameterName.
                    If (m_ar_OLEDB_Parms(intIdx).Direction = ParameterDirection.Output) Then
                        m_ar_OLEDB_Parms(intIdx).Value = m_cmd_OLEDB.Parameters(m_ar_OLEDB_Parms(intIdx).ParameterName).Value

                    End If
                Next
            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub PopulateOutputParms_OLEDB(ByVal cmd As Object)

    '--------------------------------------------------------------------------------------------------
    Private Sub PopulateOutputParms(ByVal cmd As OdbcCommand)
        '----------------------------------------------------------------------
        ' Purpose: populate our output parms with values from sp
        '
        ' Inputs: cmd     - object
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Dim intIdx As Integer = 0
        Const cstrFunctionName As String = "PopulateOutputParms_ODBC"

        Try
            '----------------------------------------------------------------------
            ' Transfer all the parameters
            If m_ar_ODBC_Parms IsNot Nothing Then
                ' The cmd argument is not read. Values come from m_cmd_ODBC.
                For intIdx = LBound(m_ar_ODBC_Parms) To UBound(m_ar_ODBC_Parms)

                    ' Only parameters with direction Output are refreshed here, matched to the
                    ' command by ParameterName.
                    If (m_ar_ODBC_Parms(intIdx).Direction = ParameterDirection.Output) Then
                        m_ar_ODBC_Parms(intIdx).Value = m_cmd_ODBC.Parameters(m_ar_ODBC_Parms(intIdx).ParameterName).Value

                    End If
                Next
            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub PopulateOutputParms_ODBC(ByVal cmd As Object)

    '--------------------------------------------------------------------------------------------------
    Private Sub PopulateOutputParms(ByVal cmd As OracleCommand)
        '----------------------------------------------------------------------
        ' Purpose: populate our output parms with values from sp
        '
        ' Inputs: cmd     - object
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Dim intIdx As Integer = 0
        Const cstrFunctionName As String = "PopulateOutputParms_ORACLE"

        Try
            '----------------------------------------------------------------------
            ' Transfer all the parameters
            If m_ar_ORACLE_Parms IsNot Nothing Then
                ' The cmd argument is not read. Values come from m_cmd_ORACLE.
                For intIdx = LBound(m_ar_ORACLE_Parms) To UBound(m_ar_ORACLE_Parms)

                    ' Only parameters with direction Output are refreshed here, matched to the
                    ' command by ParameterName.
                    If (m_ar_ORACLE_Parms(intIdx).Direction = ParameterDirection.Output) Then
                        m_ar_ORACLE_Parms(intIdx).Value = m_cmd_ORACLE.Parameters(m_ar_ORACLE_Parms(intIdx).ParameterName).Value

                    End If
                Next
            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub PopulateOutputParms_ORACLE(ByVal cmd As Object)

#End Region

    'call SP for MSSQL, OLEDB, ODBC, and ORACLE server
#Region " ExecSP Overload for All server connection command "

    '--------------------------------------------------------------------------------------------------
    Public Sub ExecSP(ByVal strProcName As String, _
                                ByRef intRtnVal As Integer, _
                                ByVal blnReturnDataset As Boolean, _
                                Optional ByRef dsResult As DataSet = Nothing, _
                                Optional ByVal strTableName As String = "")
        '----------------------------------------------------------------------
        ' Purpose: Method for executing a stored procedure
        '
        ' Inputs: strProcName  - name of the stored procedure
        '         intRtnVal    - the return value of the stored procedure
        '         blnReturnDataset - true, if the result of stored procedure
        '                                  is returned in dataset
        '                          false, if the result of stored procedure
        '                                  is NOT returned in dataset
        '         dsResult     - the returned data set.
        '         strTableName - table name of the returned datasets.
        ' Returns: None
        '----------------------------------------------------------------------
        Select Case Me.m_enumCnnDBOpt

            ' Only the options listed here are handled. Any other value of ConnectDBOpt runs
            ' nothing and leaves intRtnVal, dsResult and LastErr untouched. ORACLE_CLIENT
            ' goes to the OracleClient path, not to ODBC.
            Case DBCnnOpt.MS_SQL_CLIENT
                '----------------------------------------------------------------------
                ' SQL Server
                ExecSP_MSSQL(strProcName, _
                             intRtnVal, _
                             blnReturnDataset, _
                             dsResult, _
                             strTableName)
                '----------------------------------------------------------------------
            Case DBCnnOpt.MS_SQL_OLE_ODBC, _
                DBCnnOpt.MS_SQL_OLEDB, _
                DBCnnOpt.MS_ACCESS_OLEDB, _
                DBCnnOpt.VFP_OLEDB, _
                DBCnnOpt.MS_EXCEL_OLEDB, _
                DBCnnOpt.MYSQL_OLEDB, _
                DBCnnOpt.ORACLE_OLEDB, _
                DBCnnOpt.OLEDB

                ' OLE DB providers
                ExecSP_OLEDB(strProcName, _
                             intRtnVal, _
                             blnReturnDataset, _
                             dsResult, _
                             strTableName)
                '----------------------------------------------------------------------
            Case DBCnnOpt.MS_SQL, _
                DBCnnOpt.MS_ACCESS, _
                DBCnnOpt.VFP_DBC, _
                DBCnnOpt.VFP_DBF, _
                DBCnnOpt.MS_EXCEL, _
                DBCnnOpt.MYSQL_ODBC, _
                DBCnnOpt.ORACLE_ODBC, _
                DBCnnOpt.DSN, _
                DBCnnOpt.TEXT, _
                DBCnnOpt.ODBC
                '----------------------------------------------------------------------
                ' ODBC drivers
                ExecSP_ODBC(strProcName, _
                            intRtnVal, _
                            blnReturnDataset, _
                            dsResult, _
                            strTableName)
                '----------------------------------------------------------------------
            Case DBCnnOpt.ORACLE_CLIENT
                '----------------------------------------------------------------------
                ' Oracle server
                ExecSP_ORACLE(strProcName, _
                              intRtnVal, _
                              blnReturnDataset, _
                              dsResult, _
                              strTableName)
                '----------------------------------------------------------------------
        End Select

        ' The stored parameters served this call only, so they are not sent again with the
        ' next procedure. The command keeps them for OutputCommandParms.
        m_intParmsCnt = m_cintDefaultErrorVal
        m_ar_MSSQL_Parms = Nothing
        m_ar_OLEDB_Parms = Nothing
        m_ar_ODBC_Parms = Nothing
        m_ar_ORACLE_Parms = Nothing

    End Sub            ' end of the Sub ExecSP()

    '--------------------------------------------------------------------------------------------------
    Private Sub ExecSP_MSSQL(ByVal strProcName As String, _
                                ByRef intRtnVal As Integer, _
                                ByVal blnReturnDataset As Boolean, _
                                Optional ByRef dsResult As DataSet = Nothing, _
                                Optional ByVal strTableName As String = "")
        '----------------------------------------------------------------------
        ' Purpose: Method for executing a stored procedure
        '
        ' Inputs: strProcName  - name of the stored procedure
        '         intRtnVal    - the return value of the stored procedure
        '         blnReturnDataset - true, if the result of stored procedure
        '                                  is returned in dataset
        '                          false, if the result of stored procedure
        '                                  is NOT returned in dataset
        '         dsResult     - the returned data set.
        '         strTableName - table name of the returned datasets.
        ' Returns: None
        '----------------------------------------------------------------------
        Dim cnn As SqlConnection = Nothing ' the connection

        Dim daMSSQL As SqlDataAdapter = Nothing ' the data adapter

        Dim intIdx As Integer = 0               ' Loop index

        '----------------------------------------------------------------------
        ' Store procedure name
        Const cstrFunctionName As String = "ExecSP_MSSQL"

        ' Each call opens its own connection and closes it in Finally. The command object stays in
        ' m_cmd_MSSQL after the connection is gone, so OutputCommandParms can still read parameter
        ' values once the call returns.
        Try
            ' create connection 
            cnn = New SqlConnection

            ' OpenConnection overwrites m_intRtn with the opener's result. An earlier failure
            ' therefore does not block this call, and only a result of 0 lets the command run.
            OpenConnection(cnn)

            '----------------------------------------------------------------------
            ' If connection open successfull , prepare to run command
            If (Me.m_intRtn = m_cintDefaultErrorVal) Then

                ' The previous command gives up its parameters, so the same parameter
                ' objects can be attached to this one.
                If (m_cmd_MSSQL IsNot Nothing) Then
                    m_cmd_MSSQL.Parameters.Clear()
                End If

                ' create the command object
                m_cmd_MSSQL = New SqlCommand

                ' set the command object properites
                m_cmd_MSSQL.CommandText = strProcName
                ' With CommandType.StoredProcedure the provider takes CommandText as the procedure
                ' name alone, and binds the attached parameters by name.
                m_cmd_MSSQL.CommandType = CommandType.StoredProcedure
                m_cmd_MSSQL.Connection = cnn
                ' add parameters
                If (Not (m_ar_MSSQL_Parms) Is Nothing) Then

                    ' ExecSP empties the parameter arrays after each call, so only the parameters
                    ' added since the previous call are attached.
                    For intIdx = LBound(m_ar_MSSQL_Parms) To UBound(m_ar_MSSQL_Parms)

                        ' add parameters to command
                        m_cmd_MSSQL.Parameters.Add(m_ar_MSSQL_Parms(intIdx))

                    Next

                End If
                '------------------------------------------------------------------------------------------
                ' is this a straight-forward lookup command, 
                ' or something that is being used to update records
                If (blnReturnDataset = False) Then

                    ' we just need to use the execute non query
                    intRtnVal = m_cmd_MSSQL.ExecuteNonQuery
                    '------------------------------------------------------------------------------------------
                Else

                    ' need to populate a data set
                    ' using data adapter 
                    daMSSQL = New SqlDataAdapter

                    ' assign command to adapter 
                    daMSSQL.SelectCommand = m_cmd_MSSQL

                    ' Create a DataSet if it is null
                    If (dsResult Is Nothing) Then
                        ' A DataSet created here reaches the caller only because dsResult is
                        ' ByRef. A DataSet passed in is filled in place.
                        dsResult = New DataSet
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString <> "") And _
                        (strTableName.ToString <> Nothing) Then
                        ' The existing table is emptied only when a name is given, the table
                        ' already exists, and ClearDataTableIfExists is True. Otherwise new rows
                        ' are added to the rows already there.
                        If Not (dsResult.Tables(strTableName) Is Nothing) Then
                            If (m_blnClearDataTable = True) Then
                                ' If the table has a primary key and is not cleared, Fill
                                ' refreshes rows whose key matches instead of appending them.
                                dsResult.Tables(strTableName).Clear()
                            End If
                        End If
                    End If
                    '------------------------------------------------------------------------------------------
                    If (m_blnAddPrimaryKey = True) Then
                        ' Add primary key
                        ' Add primary key to the data table
                        daMSSQL.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    Else
                        ' Don't add primary key.
                        daMSSQL.MissingSchemaAction = MissingSchemaAction.Add
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString = "") Or _
                        (strTableName.ToString = Nothing) Then
                        '------------------------------------------------------------------------------------------
                        ' fill schema 
                        ' `If data table name is blank then the name of data table will be
                        ' filled with 'Table'
                        'The resulting DataTable is named based on the SELECT command of the 
                        'DataAdapter. If the SELECT command consists exclusively of a stored 
                        'procedure that returns more than one table, tables are named 
                        'Table, Table1, Qualified table names such as Owner.Table are 
                        'returned from SQL Server with names such as Owner.Table, Owner.Table1, 
                        'and so on.
                        If (m_blnAddPrimaryKey = True) Then
                            ' FillSchema also sets the primary key, so it runs only with AddPrimaryKey.
                            daMSSQL.FillSchema(dsResult, SchemaType.Mapped)
                        End If

                        ' populate 
                        ' Return total records in dsResult
                        intRtnVal = daMSSQL.Fill(dsResult)
                        '------------------------------------------------------------------------------------------
                    Else
                        ' As the name of the table filled and return to dsResult
                        ' fill schema
                        If (m_blnAddPrimaryKey = True) Then
                            daMSSQL.FillSchema(dsResult, SchemaType.Mapped, strTableName)
                        End If

                        ' populate
                        ' Return total records in dsResult 
                        intRtnVal = daMSSQL.Fill(dsResult, strTableName)
                    End If
                    '------------------------------------------------------------------------------------------

                End If

                '---------------------------------------------------------------------------------------------
                If (m_cmd_MSSQL IsNot Nothing) Then

                    ' Output values are copied back only after the command has run. Any exception
                    ' jumps to the handler and skips this step.
                    If (Me.m_intRtn = m_cintDefaultErrorVal) Then
                        Call PopulateOutputParms(m_cmd_MSSQL)
                    End If
                End If
            End If

        Catch ex As Exception
            ' After a failure LastErr is -1 and LastException holds the cause. intRtnVal keeps
            ' whatever it had before, and dsResult may hold tables added before the error.
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally
            If daMSSQL IsNot Nothing Then
                daMSSQL.Dispose()
            End If
            daMSSQL = Nothing

            '----------------------------------------------------------------------
            ' close connection 
            If (cnn IsNot Nothing) Then

                ' Close runs only on a connection that is not yet closed, and Dispose always runs.
                ' This covers both an open that failed and a command that failed.
                If (cnn.State <> ConnectionState.Closed) Then
                    cnn.Close()

                End If
                cnn.Dispose()

            End If
            cnn = Nothing

        End Try

    End Sub            ' end of the Sub ExecSP_MSSQL()

    '--------------------------------------------------------------------------------------------------
    Private Sub ExecSP_OLEDB(ByVal strProcName As String, _
                                ByRef intRtnVal As Integer, _
                                ByVal blnReturnDataset As Boolean, _
                                Optional ByRef dsResult As DataSet = Nothing, _
                                Optional ByVal strTableName As String = "")
        '----------------------------------------------------------------------
        ' Purpose: Method for executing a stored procedure
        '
        ' Inputs: strProcName  - name of the stored procedure
        '         intRtnVal    - the return value of the stored procedure
        '         blnReturnDataset - true, if the result of stored procedure
        '                                  is returned in dataset
        '                          false, if the result of stored procedure
        '                                  is NOT returned in dataset
        '         dsResult     - the returned data set.
        '         strTableName - table name of the returned datasets.
        ' Returns: None
        '----------------------------------------------------------------------
        Dim cnn As OleDbConnection = Nothing ' the connection

        Dim daOLEDB As OleDbDataAdapter = Nothing ' the data adapter

        Dim intIdx As Integer = 0               ' Loop index

        '----------------------------------------------------------------------
        ' Store procedure name
        Const cstrFunctionName As String = "ExecSP_OLEDB"

        Try
            ' create connection 
            cnn = New OleDbConnection

            ' OpenConnection overwrites m_intRtn. Only a result of 0 lets the command run.
            OpenConnection(cnn)

            '----------------------------------------------------------------------
            ' If connection open successfull , prepare to run command
            If (Me.m_intRtn = m_cintDefaultErrorVal) Then

                ' The previous command gives up its parameters, so the same parameter
                ' objects can be attached to this one.
                If (m_cmd_OLEDB IsNot Nothing) Then
                    m_cmd_OLEDB.Parameters.Clear()
                End If

                ' create the command object
                m_cmd_OLEDB = New OleDbCommand

                ' set the command object properites
                m_cmd_OLEDB.CommandText = strProcName
                m_cmd_OLEDB.CommandType = CommandType.StoredProcedure
                m_cmd_OLEDB.Connection = cnn

                ' add parameters
                If (Not (m_ar_OLEDB_Parms) Is Nothing) Then

                    For intIdx = LBound(m_ar_OLEDB_Parms) To UBound(m_ar_OLEDB_Parms)

                        ' add parameters to command
                        m_cmd_OLEDB.Parameters.Add(m_ar_OLEDB_Parms(intIdx))

                    Next

                End If
                '------------------------------------------------------------------------------------------
                ' is this a straight-forward lookup command, 
                ' or something that is being used to update records
                If (blnReturnDataset = False) Then

                    ' we just need to use the execute non query
                    intRtnVal = m_cmd_OLEDB.ExecuteNonQuery
                    '------------------------------------------------------------------------------------------
                Else

                    ' need to populate a data set
                    ' using data adapter 
                    daOLEDB = New OleDbDataAdapter

                    ' assign command to adapter 
                    daOLEDB.SelectCommand = m_cmd_OLEDB

                    ' Create a DataSet if it is null
                    If (dsResult Is Nothing) Then
                        dsResult = New DataSet
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString <> "") And _
                        (strTableName.ToString <> Nothing) Then
                        ' The existing table is emptied only when a name is given, the table
                        ' exists, and the clear flag is True.
                        If Not (dsResult.Tables(strTableName) Is Nothing) Then
                            If (m_blnClearDataTable = True) Then
                                dsResult.Tables(strTableName).Clear()

                            End If
                        End If
                    End If
                    '------------------------------------------------------------------------------------------
                    If (m_blnAddPrimaryKey = True) Then
                        ' Add primary key
                        ' Add primary key to the data table
                        daOLEDB.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    Else
                        ' Don't add primary key.
                        daOLEDB.MissingSchemaAction = MissingSchemaAction.Add
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString = "") Or _
                        (strTableName.ToString = Nothing) Then
                        '------------------------------------------------------------------------------------------
                        ' fill schema 
                        ' `If data table name is blank then the name of data table will be
                        ' filled with 'Table'
                        'The resulting DataTable is named based on the SELECT command of the 
                        'DataAdapter. If the SELECT command consists exclusively of a stored 
                        'procedure that returns more than one table, tables are named 
                        'Table, Table1, Qualified table names such as Owner.Table are 
                        'returned from SQL Server with names such as Owner.Table, Owner.Table1, 
                        'and so on.
                        If (m_blnAddPrimaryKey = True) Then
                            ' FillSchema also sets the primary key, so it runs only with AddPrimaryKey.
                            daOLEDB.FillSchema(dsResult, SchemaType.Mapped)
                        End If

                        ' populate 
                        ' Return total records in dsResult
                        intRtnVal = daOLEDB.Fill(dsResult)
                        '------------------------------------------------------------------------------------------
                    Else
                        ' As the name of the table filled and return to dsResult
                        ' fill schema
                        If (m_blnAddPrimaryKey = True) Then
                            daOLEDB.FillSchema(dsResult, SchemaType.Mapped, strTableName)
                        End If

                        ' populate
                        ' Return total records in dsResult 
                        intRtnVal = daOLEDB.Fill(dsResult, strTableName)
                    End If
                    '------------------------------------------------------------------------------------------

                End If

                '---------------------------------------------------------------------------------------------
                If (m_cmd_OLEDB IsNot Nothing) Then

                    If (Me.m_intRtn = m_cintDefaultErrorVal) Then
                        Call PopulateOutputParms(m_cmd_OLEDB)

                    End If
                End If
            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally
            If daOLEDB IsNot Nothing Then
                daOLEDB.Dispose()
            End If
            daOLEDB = Nothing

            '----------------------------------------------------------------------
            ' close connection 
            If (cnn IsNot Nothing) Then

                If (cnn.State <> ConnectionState.Closed) Then
                    cnn.Close()

                End If
                cnn.Dispose()

            End If
            cnn = Nothing

        End Try

    End Sub            ' end of the Sub ExecSP_OLEDB()

    '--------------------------------------------------------------------------------------------------
    Private Sub ExecSP_ODBC(ByVal strProcName As String, _
                                ByRef intRtnVal As Integer, _
                                ByVal blnReturnDataset As Boolean, _
                                Optional ByRef dsResult As DataSet = Nothing, _
                                Optional ByVal strTableName As String = "")
        '----------------------------------------------------------------------
        ' Purpose: Method for executing a stored procedure
        '
        ' Inputs: strProcName  - name of the stored procedure
        '         intRtnVal    - the return value of the stored procedure
        '         blnReturnDataset - true, if the result of stored procedure
        '                                  is returned in dataset
        '                          false, if the result of stored procedure
        '                                  is NOT returned in dataset
        '         dsResult     - the returned data set.
        '         strTableName - table name of the returned datasets.
        ' Returns: None
        '----------------------------------------------------------------------
        Dim cnn As OdbcConnection = Nothing ' the connection

        Dim daODBC As OdbcDataAdapter = Nothing ' the data adapter

        Dim intIdx As Integer = 0               ' Loop index

        Dim strStoredProcedure As String = String.Empty

        '----------------------------------------------------------------------
        ' Store procedure name
        Const cstrFunctionName As String = "ExecSP_ODBC"

        Try
            ' create connection 
            cnn = New OdbcConnection

            ' OpenConnection overwrites m_intRtn. Only a result of 0 lets the command run.
            OpenConnection(cnn)

            '----------------------------------------------------------------------
            ' If connection open successfull , prepare to run command
            If (Me.m_intRtn = m_cintDefaultErrorVal) Then

                ' The previous command gives up its parameters, so the same parameter
                ' objects can be attached to this one.
                If (m_cmd_ODBC IsNot Nothing) Then
                    m_cmd_ODBC.Parameters.Clear()
                End If

                ' create the command object
                m_cmd_ODBC = New OdbcCommand

                ' Build up the stored procedure name with call
                strStoredProcedure = BuildupProcedureName(strProcName)

                ' set the command object properites
                m_cmd_ODBC.CommandText = strStoredProcedure
                ' CommandText holds the full call escape built above, not the bare name.
                ' Parameters bind by position, in array order.
                m_cmd_ODBC.CommandType = CommandType.StoredProcedure
                m_cmd_ODBC.Connection = cnn

                ' add parameters
                If (Not (m_ar_ODBC_Parms) Is Nothing) Then

                    For intIdx = LBound(m_ar_ODBC_Parms) To UBound(m_ar_ODBC_Parms)

                        ' add parameters to command
                        m_cmd_ODBC.Parameters.Add(m_ar_ODBC_Parms(intIdx))

                    Next

                End If
                '------------------------------------------------------------------------------------------
                ' is this a straight-forward lookup command, 
                ' or something that is being used to update records
                If (blnReturnDataset = False) Then

                    ' we just need to use the execute non query
                    intRtnVal = m_cmd_ODBC.ExecuteNonQuery
                    '------------------------------------------------------------------------------------------
                Else

                    ' need to populate a data set
                    ' using data adapter 
                    daODBC = New OdbcDataAdapter

                    ' assign command to adapter 
                    daODBC.SelectCommand = m_cmd_ODBC

                    ' Create a DataSet if it is null
                    If (dsResult Is Nothing) Then
                        dsResult = New DataSet
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString <> "") And _
                        (strTableName.ToString <> Nothing) Then
                        ' The existing table is emptied only when a name is given, the table
                        ' exists, and the clear flag is True.
                        If Not (dsResult.Tables(strTableName) Is Nothing) Then
                            If (m_blnClearDataTable = True) Then
                                dsResult.Tables(strTableName).Clear()

                            End If
                        End If
                    End If
                    '------------------------------------------------------------------------------------------
                    If (m_blnAddPrimaryKey = True) Then
                        ' Add primary key
                        ' Add primary key to the data table
                        daODBC.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    Else
                        ' Don't add primary key.
                        daODBC.MissingSchemaAction = MissingSchemaAction.Add
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString = "") Or _
                        (strTableName.ToString = Nothing) Then
                        '------------------------------------------------------------------------------------------
                        ' fill schema 
                        ' `If data table name is blank then the name of data table will be
                        ' filled with 'Table'
                        'The resulting DataTable is named based on the SELECT command of the 
                        'DataAdapter. If the SELECT command consists exclusively of a stored 
                        'procedure that returns more than one table, tables are named 
                        'Table, Table1, Qualified table names such as Owner.Table are 
                        'returned from SQL Server with names such as Owner.Table, Owner.Table1, 
                        'and so on.
                        If (m_blnAddPrimaryKey = True) Then
                            ' FillSchema also sets the primary key, so it runs only with AddPrimaryKey.
                            daODBC.FillSchema(dsResult, SchemaType.Mapped)
                        End If

                        ' populate 
                        ' Return total records in dsResult
                        intRtnVal = daODBC.Fill(dsResult)
                        '------------------------------------------------------------------------------------------
                    Else
                        ' As the name of the table filled and return to dsResult
                        ' fill schema
                        If (m_blnAddPrimaryKey = True) Then
                            daODBC.FillSchema(dsResult, SchemaType.Mapped, strTableName)
                        End If

                        ' populate
                        ' Return total records in dsResult 
                        intRtnVal = daODBC.Fill(dsResult, strTableName)
                    End If
                    '------------------------------------------------------------------------------------------

                End If

                '---------------------------------------------------------------------------------------------
                If (m_cmd_ODBC IsNot Nothing) Then

                    If (Me.m_intRtn = m_cintDefaultErrorVal) Then
                        Call PopulateOutputParms(m_cmd_ODBC)

                    End If
                End If
            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally
            If daODBC IsNot Nothing Then
                daODBC.Dispose()
            End If
            daODBC = Nothing

            '----------------------------------------------------------------------
            ' close connection 
            If (cnn IsNot Nothing) Then

                If (cnn.State <> ConnectionState.Closed) Then
                    cnn.Close()

                End If
                cnn.Dispose()

            End If
            cnn = Nothing

        End Try

    End Sub            ' end of the Sub ExecSP_ODBC()

    '--------------------------------------------------------------------------------------------------
    Private Sub ExecSP_ORACLE(ByVal strProcName As String, _
                                ByRef intRtnVal As Integer, _
                                ByVal blnReturnDataset As Boolean, _
                                Optional ByRef dsResult As DataSet = Nothing, _
                                Optional ByVal strTableName As String = "")
        '----------------------------------------------------------------------
        ' Purpose: Method for executing a stored procedure
        '
        ' Inputs: strProcName  - name of the stored procedure
        '         intRtnVal    - the return value of the stored procedure
        '         blnReturnDataset - true, if the result of stored procedure
        '                                  is returned in dataset
        '                          false, if the result of stored procedure
        '                                  is NOT returned in dataset
        '         dsResult     - the returned data set.
        '         strTableName - table name of the returned datasets.
        ' Returns: None
        '----------------------------------------------------------------------
        Dim cnn As OracleConnection = Nothing ' the connection

        Dim daORACLE As OracleDataAdapter = Nothing ' the data adapter

        Dim intIdx As Integer = 0               ' Loop index

        '----------------------------------------------------------------------
        ' Store procedure name
        Const cstrFunctionName As String = "ExecSP_ORACLE"

        Try
            ' create connection 
            cnn = New OracleConnection

            ' OpenConnection overwrites m_intRtn. Only a result of 0 lets the command run.
            OpenConnection(cnn)

            '----------------------------------------------------------------------
            ' If connection open successfull , prepare to run command
            If (Me.m_intRtn = m_cintDefaultErrorVal) Then

                ' The previous command gives up its parameters, so the same parameter
                ' objects can be attached to this one.
                If (m_cmd_ORACLE IsNot Nothing) Then
                    m_cmd_ORACLE.Parameters.Clear()
                End If

                ' create the command object
                m_cmd_ORACLE = New OracleCommand

                ' set the command object properites
                m_cmd_ORACLE.CommandText = strProcName
                m_cmd_ORACLE.CommandType = CommandType.StoredProcedure
                m_cmd_ORACLE.Connection = cnn

                ' add parameters
                If (Not (m_ar_ORACLE_Parms) Is Nothing) Then

                    For intIdx = LBound(m_ar_ORACLE_Parms) To UBound(m_ar_ORACLE_Parms)

                        ' add parameters to command
                        m_cmd_ORACLE.Parameters.Add(m_ar_ORACLE_Parms(intIdx))

                    Next

                End If
                '------------------------------------------------------------------------------------------
                ' is this a straight-forward lookup command, 
                ' or something that is being used to update records
                If (blnReturnDataset = False) Then

                    ' we just need to use the execute non query
                    intRtnVal = m_cmd_ORACLE.ExecuteNonQuery
                    '------------------------------------------------------------------------------------------
                Else

                    ' need to populate a data set
                    ' using data adapter 
                    daORACLE = New OracleDataAdapter

                    ' assign command to adapter 
                    daORACLE.SelectCommand = m_cmd_ORACLE

                    ' Create a DataSet if it is null
                    If (dsResult Is Nothing) Then
                        dsResult = New DataSet

                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString <> "") And _
                        (strTableName.ToString <> Nothing) Then
                        ' The existing table is emptied only when a name is given, the table
                        ' exists, and the clear flag is True.
                        If Not (dsResult.Tables(strTableName) Is Nothing) Then
                            If (m_blnClearDataTable = True) Then
                                dsResult.Tables(strTableName).Clear()

                            End If
                        End If
                    End If
                    '------------------------------------------------------------------------------------------
                    If (m_blnAddPrimaryKey = True) Then
                        ' Add primary key
                        ' Add primary key to the data table
                        daORACLE.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    Else
                        ' Don't add primary key.
                        daORACLE.MissingSchemaAction = MissingSchemaAction.Add
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString = "") Or _
                        (strTableName.ToString = Nothing) Then
                        '------------------------------------------------------------------------------------------
                        ' fill schema 
                        ' `If data table name is blank then the name of data table will be
                        ' filled with 'Table'
                        'The resulting DataTable is named based on the SELECT command of the 
                        'DataAdapter. If the SELECT command consists exclusively of a stored 
                        'procedure that returns more than one table, tables are named 
                        'Table, Table1, Qualified table names such as Owner.Table are 
                        'returned from SQL Server with names such as Owner.Table, Owner.Table1, 
                        'and so on.
                        If (m_blnAddPrimaryKey = True) Then
                            ' FillSchema also sets the primary key, so it runs only with AddPrimaryKey.
                            daORACLE.FillSchema(dsResult, SchemaType.Mapped)
                        End If

                        ' populate 
                        ' Return total records in dsResult
                        intRtnVal = daORACLE.Fill(dsResult)
                        '------------------------------------------------------------------------------------------
                    Else
                        ' As the name of the table filled and return to dsResult
                        ' fill schema
                        If (m_blnAddPrimaryKey = True) Then
                            daORACLE.FillSchema(dsResult, SchemaType.Mapped, strTableName)
                        End If

                        ' populate
                        ' Return total records in dsResult 
                        intRtnVal = daORACLE.Fill(dsResult, strTableName)
                    End If
                    '------------------------------------------------------------------------------------------

                End If

                '---------------------------------------------------------------------------------------------
                If (m_cmd_ORACLE IsNot Nothing) Then

                    If (Me.m_intRtn = m_cintDefaultErrorVal) Then
                        Call PopulateOutputParms(m_cmd_ORACLE)

                    End If
                End If
            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally
            If daORACLE IsNot Nothing Then
                daORACLE.Dispose()
            End If
            daORACLE = Nothing

            '----------------------------------------------------------------------
            ' close connection 
            If (cnn IsNot Nothing) Then

                If (cnn.State <> ConnectionState.Closed) Then
                    cnn.Close()

                End If
                cnn.Dispose()

            End If
            cnn = Nothing

        End Try

    End Sub            ' end of the Sub ExecSP_ORACLE()

#End Region

    'Call SQL command for all server connection.
#Region " ExecSQL Overload for all server. "

    '--------------------------------------------------------------------------------------------------
    Public Sub ExecSQL(ByVal strSQLCmd As String, _
                            ByRef intRtnVal As Integer, _
                            ByVal blnReturnDataset As Boolean, _
                            Optional ByRef dsResult As DataSet = Nothing, _
                            Optional ByVal strTableName As String = "")
        '----------------------------------------------------------------------
        ' Purpose: Method for executing a SQL statement
        '
        ' Inputs: strSQLCmd    - SQL statement 
        '         intRtnVal    - the return value of the stored procedure
        '         blnReturnDataset - true, if the result of stored procedure
        '                                  is returned in dataset
        '                          false, if the result of stored procedure
        '                                  is NOT returned in dataset
        '         dsResult     - the returned data set.
        '         strTableName - table name of the returned datasets.
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Select Case Me.m_enumCnnDBOpt

            ' Only the options listed here are handled. Any other value runs nothing and leaves
            ' intRtnVal, dsResult and LastErr untouched. ORACLE_CLIENT goes to the
            ' OracleClient path.
            Case DBCnnOpt.MS_SQL_CLIENT
                '----------------------------------------------------------------------
                ' SQL Server
                ExecSQL_MSSQL(strSQLCmd, _
                              intRtnVal, _
                              blnReturnDataset, _
                              dsResult, _
                              strTableName)
                '----------------------------------------------------------------------
            Case DBCnnOpt.MS_SQL_OLE_ODBC, _
                DBCnnOpt.MS_SQL_OLEDB, _
                DBCnnOpt.MS_ACCESS_OLEDB, _
                DBCnnOpt.VFP_OLEDB, _
                DBCnnOpt.MS_EXCEL_OLEDB, _
                DBCnnOpt.MYSQL_OLEDB, _
                DBCnnOpt.ORACLE_OLEDB, _
                DBCnnOpt.OLEDB

                ' OLE DB providers
                ExecSQL_OLEDB(strSQLCmd, _
                              intRtnVal, _
                              blnReturnDataset, _
                              dsResult, _
                              strTableName)
                '----------------------------------------------------------------------
            Case DBCnnOpt.MS_SQL, _
                DBCnnOpt.MS_ACCESS, _
                DBCnnOpt.VFP_DBC, _
                DBCnnOpt.VFP_DBF, _
                DBCnnOpt.MS_EXCEL, _
                DBCnnOpt.MYSQL_ODBC, _
                DBCnnOpt.ORACLE_ODBC, _
                DBCnnOpt.DSN, _
                DBCnnOpt.TEXT, _
                DBCnnOpt.ODBC
                '----------------------------------------------------------------------
                ' ODBC drivers
                ExecSQL_ODBC(strSQLCmd, _
                             intRtnVal, _
                             blnReturnDataset, _
                             dsResult, _
                             strTableName)
                '----------------------------------------------------------------------
            Case DBCnnOpt.ORACLE_CLIENT
                '----------------------------------------------------------------------
                ' Oracle server
                ExecSQL_ORACLE(strSQLCmd, _
                              intRtnVal, _
                              blnReturnDataset, _
                              dsResult, _
                              strTableName)
                '----------------------------------------------------------------------
        End Select

    End Sub            ' end of the Sub ExecSQL()

    '--------------------------------------------------------------------------------------------------
    Private Sub ExecSQL_MSSQL(ByVal strSQLCmd As String, _
                            ByRef intRtnVal As Integer, _
                            ByVal blnReturnDataset As Boolean, _
                            Optional ByRef dsResult As DataSet = Nothing, _
                            Optional ByVal strTableName As String = "")
        '----------------------------------------------------------------------
        ' Purpose: Method for executing a SQL statement
        '
        ' Inputs: strSQLCmd    - SQL statement 
        '         intRtnVal    - the return value of the stored procedure
        '         blnReturnDataset - true, if the result of stored procedure
        '                                  is returned in dataset
        '                          false, if the result of stored procedure
        '                                  is NOT returned in dataset
        '         dsResult     - the returned data set.
        '         strTableName - table name of the returned datasets.
        ' Returns: None
        '----------------------------------------------------------------------
        Dim cnn As SqlConnection = Nothing ' the connection

        Dim daMSSQL As SqlDataAdapter = Nothing ' the data adapter

        '----------------------------------------------------------------------
        ' Store function name
        Const cstrFunctionName As String = "ExecSQL_MSSQL"

        ' ExecSQL attaches none of the stored parameters. The text runs as given, and m_cmd_MSSQL
        ' is replaced by a command with an empty parameter collection. A later OutputCommandParms
        ' call for SQL Server therefore finds no parameter by name.
        Try
            ' create connection 
            cnn = New SqlConnection

            OpenConnection(cnn)

            '----------------------------------------------------------------------
            ' If connection open successfull , prepare to run command
            If (Me.m_intRtn = m_cintDefaultErrorVal) Then

                ' The previous command gives up its parameters, so the same parameter
                ' objects can be attached to this one.
                If (m_cmd_MSSQL IsNot Nothing) Then
                    m_cmd_MSSQL.Parameters.Clear()
                End If

                ' create the command object 
                m_cmd_MSSQL = New SqlCommand(strSQLCmd, cnn)

                '------------------------------------------------------------------------------------------------
                ' Return datset?
                If (blnReturnDataset = False) Then

                    ' we just need to use the execute non query
                    intRtnVal = m_cmd_MSSQL.ExecuteNonQuery
                    '------------------------------------------------------------------------------------------------
                Else

                    ' need to populate a data set
                    ' using data adapter 
                    daMSSQL = New SqlDataAdapter

                    ' assign command to adapter 
                    daMSSQL.SelectCommand = m_cmd_MSSQL

                    ' Create a DataSet if it is null
                    If (dsResult Is Nothing) Then
                        dsResult = New DataSet
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString <> "") And _
                        (strTableName.ToString <> Nothing) Then
                        ' The existing table is emptied only when a name is given, the table
                        ' exists, and the clear flag is True.
                        If Not (dsResult.Tables(strTableName) Is Nothing) Then
                            If (m_blnClearDataTable = True) Then
                                dsResult.Tables(strTableName).Clear()

                            End If
                        End If
                    End If
                    '------------------------------------------------------------------------------------------
                    If (m_blnAddPrimaryKey = True) Then
                        ' Add primary key
                        ' Add primary key to the data table
                        daMSSQL.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    Else
                        ' Don't add primary key.
                        daMSSQL.MissingSchemaAction = MissingSchemaAction.Add
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString = "") Or _
                        (strTableName.ToString = Nothing) Then
                        '------------------------------------------------------------------------------------------
                        ' fill schema 
                        ' `If data table name is blank then the name of data table will be
                        ' filled with 'Table'
                        'The resulting DataTable is named based on the SELECT command of the 
                        'DataAdapter. If the SELECT command consists exclusively of a stored 
                        'procedure that returns more than one table, tables are named 
                        'Table, Table1, Qualified table names such as Owner.Table are 
                        'returned from SQL Server with names such as Owner.Table, Owner.Table1, 
                        'and so on.
                        If (m_blnAddPrimaryKey = True) Then
                            ' FillSchema also sets the primary key, so it runs only with AddPrimaryKey.
                            daMSSQL.FillSchema(dsResult, SchemaType.Mapped)
                        End If

                        ' populate 
                        ' Return total records in dsResult
                        intRtnVal = daMSSQL.Fill(dsResult)
                        '------------------------------------------------------------------------------------------
                    Else
                        ' As the name of the table filled and return to dsResult
                        ' fill schema
                        If (m_blnAddPrimaryKey = True) Then
                            daMSSQL.FillSchema(dsResult, SchemaType.Mapped, strTableName)
                        End If

                        ' populate
                        ' Return total records in dsResult 
                        intRtnVal = daMSSQL.Fill(dsResult, strTableName)
                    End If
                    '------------------------------------------------------------------------------------------
                End If
            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally
            '----------------------------------------------------------------------
            ' close connection 
            If daMSSQL IsNot Nothing Then
                daMSSQL.Dispose()
            End If
            daMSSQL = Nothing


            If (cnn IsNot Nothing) Then

                If (cnn.State <> ConnectionState.Closed) Then
                    cnn.Close()

                End If
                cnn.Dispose()

            End If
            cnn = Nothing

        End Try

    End Sub            ' end of the Sub ExecSQL_MSSQL()

    '--------------------------------------------------------------------------------------------------
    Private Sub ExecSQL_OLEDB(ByVal strSQLCmd As String, _
                            ByRef intRtnVal As Integer, _
                            ByVal blnReturnDataset As Boolean, _
                            Optional ByRef dsResult As DataSet = Nothing, _
                            Optional ByVal strTableName As String = "")
        '----------------------------------------------------------------------
        ' Purpose: Method for executing a SQL statement
        '
        ' Inputs: strSQLCmd    - SQL statement 
        '         intRtnVal    - the return value of the stored procedure
        '         blnReturnDataset - true, if the result of stored procedure
        '                                  is returned in dataset
        '                          false, if the result of stored procedure
        '                                  is NOT returned in dataset
        '         dsResult     - the returned data set.
        '         strTableName - table name of the returned datasets.
        ' Returns: None
        '----------------------------------------------------------------------
        Dim cnn As OleDbConnection = Nothing ' the connection

        Dim daOLEDB As OleDbDataAdapter = Nothing ' the data adapter

        '----------------------------------------------------------------------
        ' Store function name
        Const cstrFunctionName As String = "ExecSQL_OLEDB"

        ' No stored OleDb parameters are attached. m_cmd_OLEDB is replaced by a command whose
        ' parameter collection is empty.
        Try
            ' create connection 
            cnn = New OleDbConnection

            OpenConnection(cnn)

            '----------------------------------------------------------------------
            ' If connection open successfull , prepare to run command
            If (Me.m_intRtn = m_cintDefaultErrorVal) Then

                ' The previous command gives up its parameters, so the same parameter
                ' objects can be attached to this one.
                If (m_cmd_OLEDB IsNot Nothing) Then
                    m_cmd_OLEDB.Parameters.Clear()
                End If

                ' create the command object 
                m_cmd_OLEDB = New OleDbCommand(strSQLCmd, cnn)

                '------------------------------------------------------------------------------------------------
                ' Return datset?
                If (blnReturnDataset = False) Then

                    ' we just need to use the execute non query
                    intRtnVal = m_cmd_OLEDB.ExecuteNonQuery
                    '------------------------------------------------------------------------------------------------
                Else

                    ' need to populate a data set
                    ' using data adapter 
                    daOLEDB = New OleDbDataAdapter

                    ' assign command to adapter 
                    daOLEDB.SelectCommand = m_cmd_OLEDB

                    ' Create a DataSet if it is null
                    If (dsResult Is Nothing) Then
                        dsResult = New DataSet
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString <> "") And _
                        (strTableName.ToString <> Nothing) Then
                        ' The existing table is emptied only when a name is given, the table
                        ' exists, and the clear flag is True.
                        If Not (dsResult.Tables(strTableName) Is Nothing) Then
                            If (m_blnClearDataTable = True) Then
                                dsResult.Tables(strTableName).Clear()

                            End If
                        End If
                    End If
                    '------------------------------------------------------------------------------------------
                    If (m_blnAddPrimaryKey = True) Then
                        ' Add primary key
                        ' Add primary key to the data table
                        daOLEDB.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    Else
                        ' Don't add primary key.
                        daOLEDB.MissingSchemaAction = MissingSchemaAction.Add
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString = "") Or _
                        (strTableName.ToString = Nothing) Then
                        '------------------------------------------------------------------------------------------
                        ' fill schema 
                        ' `If data table name is blank then the name of data table will be
                        ' filled with 'Table'
                        'The resulting DataTable is named based on the SELECT command of the 
                        'DataAdapter. If the SELECT command consists exclusively of a stored 
                        'procedure that returns more than one table, tables are named 
                        'Table, Table1, Qualified table names such as Owner.Table are 
                        'returned from SQL Server with names such as Owner.Table, Owner.Table1, 
                        'and so on.
                        If (m_blnAddPrimaryKey = True) Then
                            ' FillSchema also sets the primary key, so it runs only with AddPrimaryKey.
                            daOLEDB.FillSchema(dsResult, SchemaType.Mapped)
                        End If

                        ' populate 
                        ' Return total records in dsResult
                        intRtnVal = daOLEDB.Fill(dsResult)
                        '------------------------------------------------------------------------------------------
                    Else
                        ' As the name of the table filled and return to dsResult
                        ' fill schema
                        If (m_blnAddPrimaryKey = True) Then
                            daOLEDB.FillSchema(dsResult, SchemaType.Mapped, strTableName)
                        End If

                        ' populate
                        ' Return total records in dsResult 
                        intRtnVal = daOLEDB.Fill(dsResult, strTableName)
                    End If
                    '------------------------------------------------------------------------------------------
                End If
            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally
            '----------------------------------------------------------------------
            ' close connection 

            If daOLEDB IsNot Nothing Then
                daOLEDB.Dispose()
            End If
            daOLEDB = Nothing

            If (cnn IsNot Nothing) Then

                If (cnn.State <> ConnectionState.Closed) Then
                    cnn.Close()

                End If
                cnn.Dispose()

            End If
            cnn = Nothing

        End Try

    End Sub            ' end of the Sub ExecSQL_OLEDB()

    '--------------------------------------------------------------------------------------------------
    Private Sub ExecSQL_ODBC(ByVal strSQLCmd As String, _
                            ByRef intRtnVal As Integer, _
                            ByVal blnReturnDataset As Boolean, _
                            Optional ByRef dsResult As DataSet = Nothing, _
                            Optional ByVal strTableName As String = "")
        '----------------------------------------------------------------------
        ' Purpose: Method for executing a SQL statement
        '
        ' Inputs: strSQLCmd    - SQL statement 
        '         intRtnVal    - the return value of the stored procedure
        '         blnReturnDataset - true, if the result of stored procedure
        '                                  is returned in dataset
        '                          false, if the result of stored procedure
        '                                  is NOT returned in dataset
        '         dsResult     - the returned data set.
        '         strTableName - table name of the returned datasets.
        ' Returns: None
        '----------------------------------------------------------------------
        Dim cnn As OdbcConnection = Nothing ' the connection

        Dim daODBC As OdbcDataAdapter = Nothing ' the data adapter

        '----------------------------------------------------------------------
        ' Store function name
        Const cstrFunctionName As String = "ExecSQL_ODBC"

        ' No stored Odbc parameters are attached. m_cmd_ODBC is replaced by a command whose
        ' parameter collection is empty.
        Try
            ' create connection 
            cnn = New OdbcConnection

            OpenConnection(cnn)

            '----------------------------------------------------------------------
            ' If connection open successfull , prepare to run command
            If (Me.m_intRtn = m_cintDefaultErrorVal) Then

                ' The previous command gives up its parameters, so the same parameter
                ' objects can be attached to this one.
                If (m_cmd_ODBC IsNot Nothing) Then
                    m_cmd_ODBC.Parameters.Clear()
                End If

                ' create the command object 
                m_cmd_ODBC = New OdbcCommand(strSQLCmd, cnn)

                '------------------------------------------------------------------------------------------------
                ' Return datset?
                If (blnReturnDataset = False) Then

                    ' we just need to use the execute non query
                    intRtnVal = m_cmd_ODBC.ExecuteNonQuery
                    '------------------------------------------------------------------------------------------------
                Else

                    ' need to populate a data set
                    ' using data adapter 
                    daODBC = New OdbcDataAdapter

                    ' assign command to adapter 
                    daODBC.SelectCommand = m_cmd_ODBC

                    ' Create a DataSet if it is null
                    If (dsResult Is Nothing) Then
                        dsResult = New DataSet

                    End If
                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString <> "") And _
                        (strTableName.ToString <> Nothing) Then
                        ' The existing table is emptied only when a name is given, the table
                        ' exists, and the clear flag is True.
                        If Not (dsResult.Tables(strTableName) Is Nothing) Then
                            If (m_blnClearDataTable = True) Then
                                dsResult.Tables(strTableName).Clear()

                            End If
                        End If
                    End If
                    '------------------------------------------------------------------------------------------
                    If (m_blnAddPrimaryKey = True) Then
                        ' Add primary key
                        ' Add primary key to the data table
                        daODBC.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    Else
                        ' Don't add primary key.
                        daODBC.MissingSchemaAction = MissingSchemaAction.Add
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString = "") Or _
                        (strTableName.ToString = Nothing) Then
                        '------------------------------------------------------------------------------------------
                        ' fill schema 
                        ' `If data table name is blank then the name of data table will be
                        ' filled with 'Table'
                        'The resulting DataTable is named based on the SELECT command of the 
                        'DataAdapter. If the SELECT command consists exclusively of a stored 
                        'procedure that returns more than one table, tables are named 
                        'Table, Table1, Qualified table names such as Owner.Table are 
                        'returned from SQL Server with names such as Owner.Table, Owner.Table1, 
                        'and so on.
                        If (m_blnAddPrimaryKey = True) Then
                            ' FillSchema also sets the primary key, so it runs only with AddPrimaryKey.
                            daODBC.FillSchema(dsResult, SchemaType.Mapped)
                        End If

                        ' populate 
                        ' Return total records in dsResult
                        intRtnVal = daODBC.Fill(dsResult)
                        '------------------------------------------------------------------------------------------
                    Else
                        ' As the name of the table filled and return to dsResult
                        ' fill schema
                        If (m_blnAddPrimaryKey = True) Then
                            daODBC.FillSchema(dsResult, SchemaType.Mapped, strTableName)
                        End If

                        ' populate
                        ' Return total records in dsResult 
                        intRtnVal = daODBC.Fill(dsResult, strTableName)
                    End If
                    '------------------------------------------------------------------------------------------
                End If
            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally

            '----------------------------------------------------------------------
            ' close connection 
            If daODBC IsNot Nothing Then
                daODBC.Dispose()
            End If
            daODBC = Nothing


            If (cnn IsNot Nothing) Then

                If (cnn.State <> ConnectionState.Closed) Then
                    cnn.Close()

                End If
                cnn.Dispose()

            End If
            cnn = Nothing

        End Try

    End Sub            ' end of the Sub ExecSQL_ODBC()

    '--------------------------------------------------------------------------------------------------
    Private Sub ExecSQL_ORACLE(ByVal strSQLCmd As String, _
                            ByRef intRtnVal As Integer, _
                            ByVal blnReturnDataset As Boolean, _
                            Optional ByRef dsResult As DataSet = Nothing, _
                            Optional ByVal strTableName As String = "")
        '----------------------------------------------------------------------
        ' Purpose: Method for executing a SQL statement
        '
        ' Inputs: strSQLCmd    - SQL statement 
        '         intRtnVal    - the return value of the stored procedure
        '         blnReturnDataset - true, if the result of stored procedure
        '                                  is returned in dataset
        '                          false, if the result of stored procedure
        '                                  is NOT returned in dataset
        '         dsResult     - the returned data set.
        '         strTableName - table name of the returned datasets.
        ' Returns: None
        '----------------------------------------------------------------------
        Dim cnn As OracleConnection = Nothing ' the connection

        Dim daORACLE As OracleDataAdapter = Nothing ' the data adapter

        '----------------------------------------------------------------------
        ' Store function name
        Const cstrFunctionName As String = "ExecSQL_ORACLE"

        ' No stored Oracle parameters are attached. m_cmd_ORACLE is replaced by a command whose
        ' parameter collection is empty.
        Try
            ' create connection 
            cnn = New OracleConnection

            OpenConnection(cnn)

            '----------------------------------------------------------------------
            ' If connection open successfull , prepare to run command
            If (Me.m_intRtn = m_cintDefaultErrorVal) Then

                ' The previous command gives up its parameters, so the same parameter
                ' objects can be attached to this one.
                If (m_cmd_ORACLE IsNot Nothing) Then
                    m_cmd_ORACLE.Parameters.Clear()
                End If

                ' create the command object 
                m_cmd_ORACLE = New OracleCommand(strSQLCmd, cnn)

                '------------------------------------------------------------------------------------------------
                ' Return datset?
                If (blnReturnDataset = False) Then

                    ' we just need to use the execute non query
                    intRtnVal = m_cmd_ORACLE.ExecuteNonQuery
                    '------------------------------------------------------------------------------------------------
                Else
                    ' need to populate a data set
                    ' using data adapter 
                    daORACLE = New OracleDataAdapter

                    ' assign command to adapter 
                    daORACLE.SelectCommand = m_cmd_ORACLE

                    ' Create a DataSet if it is null
                    If (dsResult Is Nothing) Then
                        dsResult = New DataSet

                    End If
                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString <> "") And _
                        (strTableName.ToString <> Nothing) Then
                        ' The existing table is emptied only when a name is given, the table
                        ' exists, and the clear flag is True.
                        If Not (dsResult.Tables(strTableName) Is Nothing) Then
                            If (m_blnClearDataTable = True) Then
                                dsResult.Tables(strTableName).Clear()

                            End If
                        End If
                    End If
                    '------------------------------------------------------------------------------------------
                    If (m_blnAddPrimaryKey = True) Then
                        ' Add primary key
                        ' Add primary key to the data table
                        daORACLE.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    Else
                        ' Don't add primary key.
                        daORACLE.MissingSchemaAction = MissingSchemaAction.Add
                    End If

                    '------------------------------------------------------------------------------------------
                    If (strTableName.ToString = "") Or _
                        (strTableName.ToString = Nothing) Then
                        '------------------------------------------------------------------------------------------
                        ' fill schema 
                        ' `If data table name is blank then the name of data table will be
                        ' filled with 'Table'
                        'The resulting DataTable is named based on the SELECT command of the 
                        'DataAdapter. If the SELECT command consists exclusively of a stored 
                        'procedure that returns more than one table, tables are named 
                        'Table, Table1, Qualified table names such as Owner.Table are 
                        'returned from SQL Server with names such as Owner.Table, Owner.Table1, 
                        'and so on.
                        If (m_blnAddPrimaryKey = True) Then
                            ' FillSchema also sets the primary key, so it runs only with AddPrimaryKey.
                            daORACLE.FillSchema(dsResult, SchemaType.Mapped)
                        End If

                        ' populate 
                        ' Return total records in dsResult
                        intRtnVal = daORACLE.Fill(dsResult)
                        '------------------------------------------------------------------------------------------
                    Else
                        ' As the name of the table filled and return to dsResult
                        ' fill schema
                        If (m_blnAddPrimaryKey = True) Then
                            daORACLE.FillSchema(dsResult, SchemaType.Mapped, strTableName)
                        End If

                        ' populate
                        ' Return total records in dsResult 
                        intRtnVal = daORACLE.Fill(dsResult, strTableName)
                    End If
                    '------------------------------------------------------------------------------------------
                End If
            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        Finally

            '----------------------------------------------------------------------
            ' close connection 
            If daORACLE IsNot Nothing Then
                daORACLE.Dispose()
            End If
            daORACLE = Nothing


            If (cnn IsNot Nothing) Then

                If (cnn.State <> ConnectionState.Closed) Then
                    cnn.Close()

                End If
                cnn.Dispose()

            End If
            cnn = Nothing

        End Try

    End Sub            ' end of the Sub ExecSQL_ORACLE()

#End Region

#Region " OutputCommandParms Overload command for all server"
    '--------------------------------------------------------------------------------------------------
    Public Sub OutputCommandParms(ByRef arParms As SqlParameter)
        '----------------------------------------------------------------------
        ' Purpose: method for getting a output parameter from the store procedure
        '
        ' Inputs: arParms as SqlParameter   - parameter for MS SQL command
        '         arParms as OleDbParameter - parameter for OleDb command
        '         arParms as OdbcParameter - parameter for Odbc command
        '         arParms as OracleParameter - parameter for Oracle command
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Const cstrFunctionName As String = "OutputCommandParms_MSSQL"

        Try

            If Not m_cmd_MSSQL Is Nothing Then
                ' This replaces the caller's reference with the command's parameter of the same
                ' name, so the caller sees the value after execution. If no command has run yet,
                ' the reference is left unchanged. A name missing from the collection makes the
                ' indexer throw, and LastErr becomes -1.
                arParms = m_cmd_MSSQL.Parameters(arParms.ParameterName)

            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub OutputCommandParms_MSSQL(ByVal arParms As Object)

    '--------------------------------------------------------------------------------------------------
    Public Sub OutputCommandParms(ByRef arParms As OleDbParameter)
        '----------------------------------------------------------------------
        ' Purpose: method for getting a output parameter from the store procedure
        '
        ' Inputs: arParms as SqlParameter   - parameter for MS SQL command
        '         arParms as OleDbParameter - parameter for OleDb command
        '         arParms as OdbcParameter - parameter for Odbc command
        '         arParms as OracleParameter - parameter for Oracle command
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Const cstrFunctionName As String = "OutputCommandParms_OLEDB"

        Try

            If Not m_cmd_OLEDB Is Nothing Then
                ' This replaces the caller's reference with the command's parameter of the same
                ' name. If no OleDb command has run yet, nothing changes. An unknown name ends in
                ' LastErr = -1.
                arParms = m_cmd_OLEDB.Parameters(arParms.ParameterName)

            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub OutputCommandParms_OLEDB(ByVal arParms As Object)

    '--------------------------------------------------------------------------------------------------
    Public Sub OutputCommandParms(ByRef arParms As OdbcParameter)
        '----------------------------------------------------------------------
        ' Purpose: method for getting a output parameter from the store procedure
        '
        ' Inputs: arParms as SqlParameter   - parameter for MS SQL command
        '         arParms as OleDbParameter - parameter for OleDb command
        '         arParms as OdbcParameter - parameter for Odbc command
        '         arParms as OracleParameter - parameter for Oracle command
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Const cstrFunctionName As String = "OutputCommandParms_ODBC"

        Try

            If Not m_cmd_ODBC Is Nothing Then
                ' This replaces the caller's reference with the command's parameter of the same
                ' name. If no Odbc command has run yet, nothing changes. An unknown name ends in
                ' LastErr = -1.
                arParms = m_cmd_ODBC.Parameters(arParms.ParameterName)

            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub OutputCommandParms_ODBC()

    '--------------------------------------------------------------------------------------------------
    Public Sub OutputCommandParms(ByRef arParms As OracleParameter)
        '----------------------------------------------------------------------
        ' Purpose: method for getting a output parameter from the store procedure
        '
        ' Inputs: arParms as SqlParameter   - parameter for MS SQL command
        '         arParms as OleDbParameter - parameter for OleDb command
        '         arParms as OdbcParameter - parameter for Odbc command
        '         arParms as OracleParameter - parameter for Oracle command
        '
        ' Returns: None
        '----------------------------------------------------------------------
        Const cstrFunctionName As String = "OutputCommandParms_ORACLE"

        Try

            If Not m_cmd_ORACLE Is Nothing Then
                ' This replaces the caller's reference with the command's parameter of the same
                ' name. If no Oracle command has run yet, nothing changes. An unknown name ends in
                ' LastErr = -1.
                arParms = m_cmd_ORACLE.Parameters(arParms.ParameterName)

            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal

        End Try

    End Sub        ' end of the Sub OutputCommandParms_ORACLE()


#End Region

#Region "Method for server connection."
    '-----------------------------------------------------------------------------------------------
    Private Sub OpenConnection(ByRef cn As SqlConnection)
        '----------------------------------------------------------------------
        ' Purpose: Open the Connection object
        '
        ' Inputs: cn - the connection to be opened
        '
        ' Returns: None - the result is kept in LastErr
        '----------------------------------------------------------------------

        '----------------------------------------------------------------------
        Dim objOpenCnn As OpenDBConnection.OpenDBConnection = _
                    New OpenDBConnection.OpenDBConnection( _
                                                        Me.m_blnShowMSG, _
                                                        Me.m_blnWriteLog, _
                                                        Me.m_strErrLogFile, _
                                                        Me.m_enumCnnDBOpt, _
                                                        Me.m_strDrv, _
                                                        Me.m_strProvider, _
                                                        Me.m_strSvr, _
                                                        Me.m_strUsr, _
                                                        Me.m_strPwd, _
                                                        Me.m_strDB, _
                                                        Me.m_intCnnTimeOut, _
                                                        Me.m_lngPortNo, _
                                                        Me.m_blnIntegratedSecurity, _
                                                        Me.m_blnPersistSecurity, _
                                                        Me.m_blnEncrypt, _
                                                        Me.m_strProtocol, _
                                                        Me.m_blnExclusiveMode, _
                                                        Me.m_intMSAccessOpenMode, _
                                                        Me.m_strFileExtension, _
                                                        Me.m_strUserDefinedString)

        '----------------------------------------------------------------------
        ' Open the connection
        objOpenCnn.OpenConnection(cn)

        '----------------------------------------------------------------------
        ' Transfer the property value from the objOpenCnn to this method.
        Me.m_intRtn = objOpenCnn.LastErr

        ' This replaces any exception recorded by an earlier call with whatever the opener
        ' reports, including when the open succeeds.
        Me.m_objException = objOpenCnn.LastException

        ' The error source comes from the opener here. ClassErrorHandle later sets it to this
        ' class's name if the command itself fails.
        Me.m_strErrorSource = objOpenCnn.ErrorSource

        ' clean up
        objOpenCnn.Dispose()
        ' The opener is disposed after its results are copied, and the opened connection stays
        ' with the caller.
        objOpenCnn = Nothing


    End Sub            ' end of the Sub OpenConnection()

    '-----------------------------------------------------------------------------------------------
    Private Sub OpenConnection(ByRef cn As OleDbConnection)
        '----------------------------------------------------------------------
        ' Purpose: Open the Connection object
        '
        ' Inputs: cn - the connection to be opened
        '
        ' Returns: None - the result is kept in LastErr
        '----------------------------------------------------------------------

        '----------------------------------------------------------------------
        Dim objOpenCnn As OpenDBConnection.OpenDBConnection = _
                    New OpenDBConnection.OpenDBConnection( _
                                                        Me.m_blnShowMSG, _
                                                        Me.m_blnWriteLog, _
                                                        Me.m_strErrLogFile, _
                                                        Me.m_enumCnnDBOpt, _
                                                        Me.m_strDrv, _
                                                        Me.m_strProvider, _
                                                        Me.m_strSvr, _
                                                        Me.m_strUsr, _
                                                        Me.m_strPwd, _
                                                        Me.m_strDB, _
                                                        Me.m_intCnnTimeOut, _
                                                        Me.m_lngPortNo, _
                                                        Me.m_blnIntegratedSecurity, _
                                                        Me.m_blnPersistSecurity, _
                                                        Me.m_blnEncrypt, _
                                                        Me.m_strProtocol, _
                                                        Me.m_blnExclusiveMode, _
                                                        Me.m_intMSAccessOpenMode, _
                                                        Me.m_strFileExtension, _
                                                        Me.m_strUserDefinedString)

        '----------------------------------------------------------------------
        ' Open the connection
        objOpenCnn.OpenConnection(cn)

        '----------------------------------------------------------------------
        ' Transfer the property value from the objOpenCnn to this method.
        Me.m_intRtn = objOpenCnn.LastErr

        ' This replaces any earlier exception with the opener's report.
        Me.m_objException = objOpenCnn.LastException

        Me.m_strErrorSource = objOpenCnn.ErrorSource

        ' clean up
        objOpenCnn.Dispose()
        objOpenCnn = Nothing


    End Sub            ' end of the Sub OpenConnection()

    '-----------------------------------------------------------------------------------------------
    Private Sub OpenConnection(ByRef cn As OdbcConnection)
        '----------------------------------------------------------------------
        ' Purpose: Open the Connection object
        '
        ' Inputs: cn - the connection to be opened
        '
        ' Returns: None - the result is kept in LastErr
        '----------------------------------------------------------------------
        '----------------------------------------------------------------------
        Dim objOpenCnn As OpenDBConnection.OpenDBConnection = _
                    New OpenDBConnection.OpenDBConnection( _
                                                        Me.m_blnShowMSG, _
                                                        Me.m_blnWriteLog, _
                                                        Me.m_strErrLogFile, _
                                                        Me.m_enumCnnDBOpt, _
                                                        Me.m_strDrv, _
                                                        Me.m_strProvider, _
                                                        Me.m_strSvr, _
                                                        Me.m_strUsr, _
                                                        Me.m_strPwd, _
                                                        Me.m_strDB, _
                                                        Me.m_intCnnTimeOut, _
                                                        Me.m_lngPortNo, _
                                                        Me.m_blnIntegratedSecurity, _
                                                        Me.m_blnPersistSecurity, _
                                                        Me.m_blnEncrypt, _
                                                        Me.m_strProtocol, _
                                                        Me.m_blnExclusiveMode, _
                                                        Me.m_intMSAccessOpenMode, _
                                                        Me.m_strFileExtension, _
                                                        Me.m_strUserDefinedString)

        '----------------------------------------------------------------------
        ' Open the connection
        objOpenCnn.OpenConnection(cn)

        '----------------------------------------------------------------------
        ' Transfer the property value from the objOpenCnn to this method.
        Me.m_intRtn = objOpenCnn.LastErr

        ' This replaces any earlier exception with the opener's report.
        Me.m_objException = objOpenCnn.LastException

        Me.m_strErrorSource = objOpenCnn.ErrorSource

        ' clean up
        objOpenCnn.Dispose()
        objOpenCnn = Nothing


    End Sub            ' end of the Sub OpenConnection()

    '-----------------------------------------------------------------------------------------------
    Private Sub OpenConnection(ByRef cn As OracleConnection)
        '----------------------------------------------------------------------
        ' Purpose: Open the Connection object
        '
        ' Inputs: cn - the connection to be opened
        '
        ' Returns: None - the result is kept in LastErr
        '----------------------------------------------------------------------

        '----------------------------------------------------------------------
        Dim objOpenCnn As OpenDBConnection.OpenDBConnection = _
                    New OpenDBConnection.OpenDBConnection( _
                                                        Me.m_blnShowMSG, _
                                                        Me.m_blnWriteLog, _
                                                        Me.m_strErrLogFile, _
                                                        Me.m_enumCnnDBOpt, _
                                                        Me.m_strDrv, _
                                                        Me.m_strProvider, _
                                                        Me.m_strSvr, _
                                                        Me.m_strUsr, _
                                                        Me.m_strPwd, _
                                                        Me.m_strDB, _
                                                        Me.m_intCnnTimeOut, _
                                                        Me.m_lngPortNo, _
                                                        Me.m_blnIntegratedSecurity, _
                                                        Me.m_blnPersistSecurity, _
                                                        Me.m_blnEncrypt, _
                                                        Me.m_strProtocol, _
                                                        Me.m_blnExclusiveMode, _
                                                        Me.m_intMSAccessOpenMode, _
                                                        Me.m_strFileExtension, _
                                                        Me.m_strUserDefinedString)

        '----------------------------------------------------------------------
        ' Open the connection
        objOpenCnn.OpenConnection(cn)

        '----------------------------------------------------------------------
        ' Transfer the property value from the objOpenCnn to this method.
        Me.m_intRtn = objOpenCnn.LastErr

        ' This replaces any earlier exception with the opener's report.
        Me.m_objException = objOpenCnn.LastException

        Me.m_strErrorSource = objOpenCnn.ErrorSource

        ' clean up
        objOpenCnn.Dispose()
        objOpenCnn = Nothing


    End Sub            ' end of the Sub OpenConnection()

    '-----------------------------------------------------------------------------------------------
    Private Function BuildupProcedureName(ByVal strOrgName As String) As String
        '----------------------------------------------------------------------
        ' Purpose: Build up stored procedure name with "{? = CALL proc_name}"
        '
        ' Inputs: strOrgName   - Original input stored procedure name
        '
        ' Returns: strStoredPorcedure with "{?= CALL proc_name}"
        '----------------------------------------------------------------------
        Dim blnHasReturnValue As Boolean
        ' Rewrites a bare procedure name into the ODBC call escape form that the ODBC driver needs
        ' to run a stored procedure. ODBC placeholders are positional, so the "?" marks stand for
        ' the entries of m_ar_ODBC_Parms in array order, and that order must match the procedure's
        ' own parameter order. The count comes from the array's Length, not from m_intParmsCnt.
        Dim intIdx As Integer
        Dim intParmsCnt As Integer  'variable this class uses
        Dim strStoredProcedure As String = ""
        ' The count starts at 0, so a Nothing array gives a call escape with no parameter list.
        intParmsCnt = 0
        blnHasReturnValue = False

        '----------------------------------------------------------------------
        ' Store the function name
        Const cstrFunctionName As String = "BuildupProcedureName"

        Try
            '----------------------------------------------------------------------
            ' First, determine if there is a return value parameter.
            If Not (m_ar_ODBC_Parms) Is Nothing Then
                intParmsCnt = ((m_ar_ODBC_Parms).Length)
                For intIdx = LBound(m_ar_ODBC_Parms) To UBound(m_ar_ODBC_Parms)

                    ' The loop stops at the first ReturnValue parameter, so at most one "? = "
                    ' prefix is emitted, however many ReturnValue entries the array holds.
                    If (m_ar_ODBC_Parms(intIdx).Direction = ParameterDirection.ReturnValue) Then
                        blnHasReturnValue = True
                        Exit For
                    End If
                Next
            End If
            '----------------------------------------------------------------------
            ' Building command. A procedure without parameters gives "{CALL GetOrder }".
            If (strOrgName <> "") Then
                '------------------------------------------------------------------------------------------
                strStoredProcedure = "{"

                ' If the stored procedure have a return parameters then stored procedure
                ' name must be prepended with a '?= ' ( ie.  {?=CALL procedure_name} )
                If (blnHasReturnValue = True) Then
                    ' The return value takes one of the counted parameters, so one fewer "?" goes
                    ' inside the parentheses. With three parameters, one of them a ReturnValue,
                    ' and the name GetOrder, the result is "{? = CALL GetOrder (?, ?)}".
                    intParmsCnt = intParmsCnt - 1
                    strStoredProcedure = strStoredProcedure & "? = "
                End If

                strStoredProcedure = strStoredProcedure & "CALL "

                ' Append the name of the stored procedure.
                strStoredProcedure = strStoredProcedure & strOrgName
                ' A space always follows the name, before the parameter list. With two parameters
                ' and no ReturnValue the text is "{CALL GetOrder (?, ?)}". With a ReturnValue as
                ' the only parameter, no parentheses are written and the text is "{? = CALL
                ' GetOrder }".
                strStoredProcedure = strStoredProcedure & " "

                '------------------------------------------------------------------------------------------
                ' Next, construct the list of parameters delimited
                ' with question marks ( ie. {?=CALL procedure_name(?, ?)} )
                If (intParmsCnt > 0) Then
                    ' Indicate the parameter list start by opening parentheses
                    strStoredProcedure = strStoredProcedure & "("

                    ' Add each parameter into the list using question mark as delimiter.
                    For intIdx = 1 To intParmsCnt

                        ' Append ',' for a >2 parameters
                        If (intIdx > 1) Then
                            ' A separator goes before every "?" except the first, so n parameters
                            ' give n marks and n - 1 commas.
                            strStoredProcedure = strStoredProcedure & ", "
                        End If

                        ' Add the each question mark to the list
                        strStoredProcedure = strStoredProcedure & "?"

                    Next

                    ' Complete the list of parameters by closing the parentheses.
                    strStoredProcedure = strStoredProcedure & ")"

                End If
                '------------------------------------------------------------------------------------------
                ' Complete the SQL command by closing the curly brace
                strStoredProcedure = strStoredProcedure & "}"

            End If

        Catch ex As Exception
            ClassErrorHandle(ex, cstrFunctionName)
            Me.m_intRtn = m_cintMaxErrorVal
            ' On any failure the caller gets an empty string, and LastErr is set to -1.
            strStoredProcedure = ""

        End Try

        '----------------------------------------------------------------------
        ' Return value
        Return (strStoredProcedure)


    End Function            ' end of the Function BuildupProcedureName(ByVal strOrgName As String) As String

#End Region

#Region " Private Method for class handle "

    '----------------------------------------------------------------------
    ' Purpose: This function handles all standard error handling code
    '
    ' Inputs: e             - the structure of error handling
    '         strProcName   - the name of the procedure where error occurs
    '
    ' Returns: None
    '----------------------------------------------------------------------
    Private Sub ClassErrorHandle(ByVal e As Exception, _
                            ByVal strProcName As String)
        '----------------------------------------------------------------------
        Dim objErrLog As ErrorLogFile.ErrorLogFile = Nothing ' error log 
        Dim strTitle As String          ' Title of the error
        Dim strMSG As String            ' Message will be shown on screen
        Const cstrFunctionName As String = "ClassErrorHandle"

        ' For example, a failure in ExecSP_MSSQL gives the title "ExecSP_MSSQL in DataLayer". This
        ' title heads the log entry and the message box.
        strTitle = strProcName.Trim & " in " & m_cstrClassName
        strMSG = ""

        ' This method does not change m_intRtn, so every caller sets -1 itself afterwards. Any
        ' error while logging or showing the message is swallowed, so the caller's handling always
        ' goes on.
        Try
            '-----------------------------------------------------------------------
            ' Copy back to the globle variable
            Me.m_objException = e
            ' The source is set to this class's name, replacing the value copied from the opener.
            Me.m_strErrorSource = m_cstrClassName

            '-----------------------------------------------------------------------
            ' Writes the error log file if the switch is turn on
            If (Me.m_blnWriteLog = True AndAlso Me.m_strErrLogFile <> "") Then
                '------------------------------------------------------------------------------------------
                objErrLog = New ErrorLogFile.ErrorLogFile(Me.m_strErrLogFile)

                ' A log entry is written only when WriteLog is True and a log file name is set.
                ' Each error creates a new ErrorLogFile object for that file.
                With objErrLog
                    .ErrModuleName = strTitle
                    .ExceptionObject = e

                    ' Call the error write here
                    Call .WriteToErrorLog()

                End With

            End If

            '-----------------------------------------------------------------------
            ' Show the msg box if necessary
            If (Me.m_blnShowMSG = True) Then
                '------------------------------------------------------------------------------------------
                ' We need to show the msg
                strMSG = strTitle & vbCrLf & e.Message

                ' show msg to user
                MessageBox.Show(strMSG, _
                                "Critical Error", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)

            End If

        Catch ex As Exception
            '----------------------------------------------------------------------
            ' do nothing, trying to catch any error that occurs and suppress it

        Finally
            ' When ShowMSG is True, the message box above is modal and holds the calling thread
            ' until the user closes it.
            objErrLog = Nothing

        End Try

    End Sub        ' end of the Sub ClassErrorHandle(ByVal e As Exception, ByVal strProcName As String)


#End Region

End Class
