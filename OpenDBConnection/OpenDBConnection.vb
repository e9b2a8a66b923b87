Imports System.Text
Imports System.Math
Imports System.Data
Imports System.Data.Sql
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data.OracleClient
Imports System.Windows.Forms
Imports ConnectionConstant.ConnectionConstant

''' <summary>
''' This class is allow your program open any other database like access, Oracle, MS SQL via Ole DB, ODBC or .Net build in Oracle, SQL Connection.
''' </summary>
Public Class OpenDBConnection
    Implements IDisposable

#Region "Declarations, Constants and Variables"

    ''' <summary>
    ''' This will assign the constant 'OpenDBConnection' to m_cstrClassName.
    ''' </summary>
    Private Const m_cstrClassName As String = "OpenDBConnection"

    ''' <summary>
    ''' This will assign 0 to m_cintDefaultErrorVal for default return value.
    ''' </summary>
    Private Const m_cintDefaultErrorVal As Integer = 0

    ''' <summary>
    ''' This will set the minimum value can be entered for error value.
    ''' </summary>
    Private Const m_cintMaxErrorVal As Integer = -9

    ''' <summary>
    ''' This will have a value as show message flag.
    ''' </summary>
    Private m_blnShowMSG As Boolean

    ''' <summary>
    ''' This will have a value as write log flag.
    ''' </summary>
    Private m_blnWriteLog As Boolean

    ''' <summary>
    ''' This will have a value as the File path that will belong this errors and execptions.
    ''' </summary>
    Private m_strErrLogFile As String

    ''' <summary>
    ''' This will be a connection to an specified database from one of this class's dependences.
    ''' </summary>
    Private m_enumCnnDBOpt As DBCnnOpt

    ''' <summary>
    ''' This will have a value as the Database driver information.
    ''' </summary>
    Private m_strDrv As String

    ''' <summary>
    ''' This will have a value as the Database Provider information.
    ''' </summary>
    Private m_strProvider As String

    ''' <summary>
    ''' This will have a value as the Database Server name or IP address.
    ''' </summary>
    Private m_strSvr As String

    ''' <summary>
    ''' This will have a value as the Database User name.
    ''' </summary>
    Private m_strUsr As String

    ''' <summary>
    ''' This will have a value as the Database User password.
    ''' </summary>
    Private m_strPwd As String

    ''' <summary>
    ''' This will have a value as the Database name.
    ''' </summary>
    Private m_strDB As String

    ''' <summary>
    ''' This will have a value as the Database Connection time out value.
    ''' </summary>
    Private m_intCnnTimeOut As Integer

    ''' <summary>
    ''' This will have a value as the Database connection port number.
    ''' </summary>
    Private m_lngPortNo As Long

    ''' <summary>
    ''' This will have a value flag as the Database Integrated Security.
    ''' </summary>
    Private m_blnIntegratedSecurity As Boolean

    ''' <summary>
    ''' This will have a value flag as the Database information persist security.
    ''' </summary>
    Private m_blnPersistSecurity As Boolean

    ''' <summary>
    ''' This will have a value flag as the Database information encrypt.
    ''' </summary>
    Private m_blnEncrypt As Boolean

    ''' <summary>
    ''' This will have a value as the Database network library information.
    ''' </summary>
    Private m_strProtocol As String

    ''' <summary>
    ''' This will have a value flag as the Database network exclusive open mode.
    ''' </summary>
    Private m_blnExclusiveMode As Boolean

    ''' <summary>
    ''' This will have a value as the Database network open mode.
    ''' </summary>
    Private m_intMSAccessOpenMode As Integer

    ''' <summary>
    ''' This will have a value as the Database file extension for database like text base database.
    ''' </summary>
    Private m_strFileExtension As String

    ''' <summary>
    ''' This will have a value flag as the indicator of UserDefinedString being used.
    ''' </summary>
    Private m_blnUserDefinedString As Boolean

    ''' <summary>
    ''' This will have a value as the Database user defined connection string.
    ''' </summary>
    Private m_strUserDefinedString As String

    ''' <summary>
    ''' This will have a value as system return value from try and catch or this class's validation.
    ''' </summary>
    Private m_intRtn As Integer

    ''' <summary>
    ''' This will have a value as the Exception object.
    ''' </summary>
    Private m_objException As Exception

    ''' <summary>
    ''' This will have a value as the class name belongs the error and exception.
    ''' </summary>
    Private m_strErrorSource As String

#End Region

#Region "OpenDBConnection Constructors"

    ''' <summary>
    ''' This will be one overload Constructor allow all options and parameters.
    ''' </summary>
    ''' <param name="ShowMSG">the show message flag.</param>
    ''' <param name="WriteLog">the write log flag.</param>
    ''' <param name="ErrLogFile">the write log file fullpath name.</param>
    ''' <param name="ConnectDBOpt">the Database option.</param>
    ''' <param name="Driver">the Database driver name.</param>
    ''' <param name="Provider">the Database provider name.</param>
    ''' <param name="ServerName">the Database server name of IP address.</param>
    ''' <param name="UserID">the Database user name.</param>
    ''' <param name="UserPassword">the Database user passwrod.</param>
    ''' <param name="ConnectDB">the Database name.</param>
    ''' <param name="ConnectionTimeOut">the Database connection time out.</param>
    ''' <param name="PortNo">the Database connection port number.</param>
    ''' <param name="UseIntegratedSecurity">the Database connection integrated security flag.</param>
    ''' <param name="PersistSecurity">the Database connection persist security flag.</param>
    ''' <param name="UseEncryption">the Database connection encrypt flag.</param>
    ''' <param name="Protocol">the Database network library information.</param>
    ''' <param name="UseExclusiveMode">the Database network exclusive mode.</param>
    ''' <param name="OpenMode">the Database connection open mode.</param>
    ''' <param name="FileExtension">the Database file extension.</param>
    ''' <param name="UserDefinedConnectString">the Database user defined connection string.</param>
    Public Sub New(ByVal ShowMSG As Boolean, _
                   ByVal WriteLog As Boolean, _
                   ByVal ErrLogFile As String, _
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
                   Optional ByVal UserDefinedConnectString As String = "")

        ' Runs InitializeVal first so every field has its default before the arguments
        ' overwrite them. Any field this overload does not assign keeps that default.
        MyClass.New()

        Try


            Me.m_blnShowMSG = ShowMSG
            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            m_strErrLogFile = ErrLogFile

            m_enumCnnDBOpt = ConnectDBOpt

            Driver = Driver.Trim()
            m_strDrv = Driver
            Provider = Provider.Trim()
            m_strProvider = Provider
            ServerName = ServerName.Trim()
            m_strSvr = ServerName
            UserID = UserID.Trim()
            m_strUsr = UserID
            UserPassword.Trim()
            m_strPwd = UserPassword
            ConnectDB = ConnectDB.Trim()
            m_strDB = ConnectDB
            ' A timeout of 0 or below is ignored, so the default of 60 from InitializeVal
            ' stays in place.
            If ConnectionTimeOut > 0 Then
                m_intCnnTimeOut = ConnectionTimeOut
            End If
            ' A port of 0 or below is ignored, so m_lngPortNo stays 0. The builder reads 0 as
            ' "use the default port for this database kind."
            If PortNo > 0 Then
                m_lngPortNo = PortNo
            End If
            m_blnIntegratedSecurity = UseIntegratedSecurity
            m_blnPersistSecurity = PersistSecurity
            m_blnEncrypt = UseEncryption
            Protocol = Protocol.Trim()
            m_strProtocol = Protocol
            m_blnExclusiveMode = UseExclusiveMode
            m_intMSAccessOpenMode = OpenMode

            FileExtension = FileExtension.Trim()
            m_strFileExtension = FileExtension

            UserDefinedConnectString.Trim()
            ' An empty user-defined string leaves the flag False, so OpenConnection builds the
            ' connection string from the separate fields instead.
            If Not UserDefinedConnectString = String.Empty And _
                    Not UserDefinedConnectString = Nothing Then
                m_strUserDefinedString = UserDefinedConnectString
                m_blnUserDefinedString = True
            End If

        Catch ex As Exception
            ' Handles the error, then maps the code. Codes -2 through -9 are kept; anything
            ' else becomes -1. Fields assigned before the failing line keep their new values,
            ' and the rest keep their previous values. For example, a Nothing Driver throws at
            ' Driver.Trim, which leaves the driver and everything after it unchanged.
            Call ClassErrorHandle(ex, "New_All_Separate")

            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If
        End Try

    End Sub

    ''' <summary>
    ''' This will be one overload Constructor allow all options and parameters.
    ''' </summary>
    ''' <param name="ShowMSG">the show message flag.</param>
    ''' <param name="ErrLogFile">the write log file fullpath name.</param>
    ''' <param name="ConnectDBOpt">the Database option.</param>
    ''' <param name="Driver">the Database driver name.</param>
    ''' <param name="Provider">the Database provider name.</param>
    ''' <param name="ServerName">the Database server name of IP address.</param>
    ''' <param name="UserID">the Database user name.</param>
    ''' <param name="UserPassword">the Database user passwrod.</param>
    ''' <param name="ConnectDB">the Database name.</param>
    Public Sub New(ByVal ShowMSG As Boolean, _
                    ByVal ErrLogFile As String, _
                    ByVal ConnectDBOpt As DBCnnOpt, _
                    ByVal Driver As String, _
                    ByVal Provider As String, _
                    ByVal ServerName As String, _
                    ByVal UserID As String, _
                    ByVal UserPassword As String, _
                    ByVal ConnectDB As String)

        MyClass.New()

        Try


            ' This overload takes no WriteLog argument, so m_blnWriteLog keeps the True
            ' default set by InitializeVal.
            Me.m_blnShowMSG = ShowMSG

            ErrLogFile = ErrLogFile.Trim()
            m_strErrLogFile = ErrLogFile


            m_enumCnnDBOpt = ConnectDBOpt

            Driver = Driver.Trim()
            m_strDrv = Driver
            Provider = Provider.Trim()
            m_strProvider = Provider
            ServerName = ServerName.Trim()
            m_strSvr = ServerName
            UserID = UserID.Trim()
            m_strUsr = UserID
            UserPassword.Trim()
            m_strPwd = UserPassword
            ConnectDB = ConnectDB.Trim()
            m_strDB = ConnectDB

        Catch ex As Exception
            Call ClassErrorHandle(ex, "New_Separate_No_Optional")

            ' Same mapping as the full constructor.
            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If
        End Try

    End Sub

    ''' <summary>
    ''' This will be one overload Constructor allow some options and parameters.
    ''' </summary>
    ''' <param name="ShowMSG">the show message flag.</param>
    ''' <param name="WriteLog">the write log flag.</param>
    ''' <param name="ErrLogFile">the write log file fullpath name.</param>
    Public Sub New(ByVal ShowMSG As Boolean, _
                    ByVal WriteLog As Boolean, _
                    ByVal ErrLogFile As String)

        MyClass.New()


        Try

            Me.m_blnShowMSG = ShowMSG
            ' No database option is set here. Before OpenConnection, set either a user-defined
            ' string or ConnectDBOpt with its fields.
            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            m_strErrLogFile = ErrLogFile

        Catch ex As Exception
            Call ClassErrorHandle(ex, "New_Separate_Basic")

            ' Same mapping as the full constructor.
            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This will be one overload Constructor allow some options and parameters.
    ''' </summary>
    ''' <param name="ShowMSG">the show message flag.</param>
    ''' <param name="WriteLog">the write log flag.</param>
    ''' <param name="ErrLogFile">the write log file fullpath name.</param>
    ''' <param name="UserDefinedConnectString">the Database user defined connection string.</param>
    ''' <param name="ConnectionTimeOut">the Database connection time out.</param>
    Public Sub New(ByVal ShowMSG As Boolean, _
                    ByVal WriteLog As Boolean, _
                    ByVal ErrLogFile As String, _
                    ByVal UserDefinedConnectString As String, _
                    Optional ByVal ConnectionTimeOut As Integer = 60)

        MyClass.New()


        Try

            ' The user-defined string set here takes priority over any fields set later.
            Me.m_blnShowMSG = ShowMSG
            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            m_strErrLogFile = ErrLogFile

            UserDefinedConnectString.Trim()
            If Not UserDefinedConnectString = String.Empty And _
                    Not UserDefinedConnectString = Nothing Then
                m_strUserDefinedString = UserDefinedConnectString
                m_blnUserDefinedString = True
            End If

            ' Same rule as the full constructor: 0 or below keeps the default of 60.
            If ConnectionTimeOut > 0 Then
                m_intCnnTimeOut = ConnectionTimeOut
            End If

        Catch ex As Exception
            Call ClassErrorHandle(ex, "New_Separate_Basic_UserDefinedConnectString")

            ' Same mapping as the full constructor.
            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If
        End Try


    End Sub


    ''' <summary>
    ''' This will be the default Constructor.
    ''' </summary>
    Public Sub New()

        ' Every other constructor calls this one first, so the defaults below always apply
        ' before any arguments.
        InitializeVal()

    End Sub

#End Region

#Region "OpenDBConnection Public Procedures and Methods"

    ''' <summary>
    ''' This will be one overload procedure allow all options and parameters.
    ''' </summary>
    ''' <param name="ShowMSG">the show message flag.</param>
    ''' <param name="WriteLog">the write log flag.</param>
    ''' <param name="ErrLogFile">the write log file fullpath name.</param>
    ''' <param name="ConnectDBOpt">the Database option.</param>
    ''' <param name="Driver">the Database driver name.</param>
    ''' <param name="Provider">the Database provider name.</param>
    ''' <param name="ServerName">the Database server name of IP address.</param>
    ''' <param name="UserID">the Database user name.</param>
    ''' <param name="UserPassword">the Database user passwrod.</param>
    ''' <param name="ConnectDB">the Database name.</param>
    ''' <param name="ConnectionTimeOut">the Database connection time out.</param>
    ''' <param name="PortNo">the Database connection port number.</param>
    ''' <param name="UseIntegratedSecurity">the Database connection integrated security flag.</param>
    ''' <param name="PersistSecurity">the Database connection persist security flag.</param>
    ''' <param name="UseEncryption">the Database connection encrypt flag.</param>
    ''' <param name="Protocol">the Database network library information.</param>
    ''' <param name="UseExclusiveMode">the Database network exclusive mode.</param>
    ''' <param name="OpenMode">the Database connection open mode.</param>
    ''' <param name="FileExtension">the Database file extension.</param>
    ''' <param name="UserDefinedConnectString">the Database user defined connection string.</param>
    Public Sub ClassParameters(ByVal ShowMSG As Boolean, _
                    ByVal WriteLog As Boolean, _
                    ByVal ErrLogFile As String, _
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
                    Optional ByVal UserDefinedConnectString As String = "")

        ' The field assignments run in the same order as in the matching constructor, so a
        ' failure partway leaves the earlier fields updated and the later ones unchanged.
        Try

            ' Nothing is validated here. Required fields are checked only when
            ' BuildupConnectionString or OpenConnection runs.
            Me.m_blnShowMSG = ShowMSG
            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            m_strErrLogFile = ErrLogFile

            m_enumCnnDBOpt = ConnectDBOpt

            Driver = Driver.Trim()
            m_strDrv = Driver
            Provider = Provider.Trim()
            m_strProvider = Provider
            ServerName = ServerName.Trim()
            m_strSvr = ServerName
            UserID = UserID.Trim()
            m_strUsr = UserID
            UserPassword.Trim()
            m_strPwd = UserPassword
            ConnectDB = ConnectDB.Trim()
            m_strDB = ConnectDB
            ' A timeout of 0 or below keeps the current value rather than the default, since
            ' InitializeVal is not rerun here.
            If ConnectionTimeOut > 0 Then
                m_intCnnTimeOut = ConnectionTimeOut
            End If
            If PortNo > 0 Then
                m_lngPortNo = PortNo
            End If
            m_blnIntegratedSecurity = UseIntegratedSecurity
            m_blnPersistSecurity = PersistSecurity
            m_blnEncrypt = UseEncryption
            Protocol = Protocol.Trim()
            m_strProtocol = Protocol
            m_blnExclusiveMode = UseExclusiveMode
            m_intMSAccessOpenMode = OpenMode

            FileExtension = FileExtension.Trim()
            m_strFileExtension = FileExtension

            UserDefinedConnectString.Trim()
            ' An empty string here does not clear a user-defined string set earlier. The old
            ' string and the True flag both stay in force.
            If Not UserDefinedConnectString = String.Empty And _
                    Not UserDefinedConnectString = Nothing Then
                m_strUserDefinedString = UserDefinedConnectString
                m_blnUserDefinedString = True
            End If

        Catch ex As Exception
            ' Same mapping as in the constructors: codes -2 to -9 are kept, and anything else
            ' becomes -1.
            Call ClassErrorHandle(ex, "ClassParameters_All_Separate")

            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This will be one overload procedure allow none optional parameters. 
    ''' </summary>
    ''' <param name="ShowMSG">the show message flag.</param>
    ''' <param name="ErrLogFile">the write log file fullpath name.</param>
    ''' <param name="ConnectDBOpt">the Database option.</param>
    ''' <param name="Driver">the Database driver name.</param>
    ''' <param name="Provider">the Database provider name.</param>
    ''' <param name="ServerName">the Database server name of IP address.</param>
    ''' <param name="UserID">the Database user name.</param>
    ''' <param name="UserPassword">the Database user passwrod.</param>
    ''' <param name="ConnectDB">the Database name.</param>
    Public Sub ClassParameters(ByVal ShowMSG As Boolean, _
                    ByVal ErrLogFile As String, _
                    ByVal ConnectDBOpt As DBCnnOpt, _
                    ByVal Driver As String, _
                    ByVal Provider As String, _
                    ByVal ServerName As String, _
                    ByVal UserID As String, _
                    ByVal UserPassword As String, _
                    ByVal ConnectDB As String)

        Try

            ' This overload has no WriteLog argument, so m_blnWriteLog keeps whatever value it
            ' held before this call.
            Me.m_blnShowMSG = ShowMSG

            ErrLogFile = ErrLogFile.Trim()
            m_strErrLogFile = ErrLogFile

            m_enumCnnDBOpt = ConnectDBOpt

            Driver = Driver.Trim()
            m_strDrv = Driver
            Provider = Provider.Trim()
            m_strProvider = Provider
            ServerName = ServerName.Trim()
            m_strSvr = ServerName
            UserID = UserID.Trim()
            m_strUsr = UserID
            UserPassword.Trim()
            m_strPwd = UserPassword
            ConnectDB = ConnectDB.Trim()
            m_strDB = ConnectDB

        Catch ex As Exception
            Call ClassErrorHandle(ex, "ClassParameters_Separate_No_Optional")

            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This will be one overload procedure allow some parameters and options.
    ''' </summary>
    ''' <param name="ShowMSG">the show message flag.</param>
    ''' <param name="WriteLog">the write log flag.</param>
    ''' <param name="ErrLogFile">the write log file fullpath name.</param>
    Public Sub ClassParameters(ByVal ShowMSG As Boolean, _
                    ByVal WriteLog As Boolean, _
                    ByVal ErrLogFile As String)


        Try

            Me.m_blnShowMSG = ShowMSG
            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            ' Only the logging settings change; connection settings are untouched.
            m_strErrLogFile = ErrLogFile
        Catch ex As Exception
            Call ClassErrorHandle(ex, "ClassParameters_Separate_Basic")

            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If
        End Try

    End Sub

    ''' <summary>
    ''' This will be one overload procedure allow some parameters and options.
    ''' </summary>
    ''' <param name="ShowMSG">the show message flag.</param>
    ''' <param name="WriteLog">the write log flag.</param>
    ''' <param name="ErrLogFile">the write log file fullpath name.</param>
    ''' <param name="UserDefinedConnectString">the Database user defined connection string.</param>
    ''' <param name="ConnectionTimeOut">the Database connection time out.</param>
    Public Sub ClassParameters(ByVal ShowMSG As Boolean, _
                    ByVal WriteLog As Boolean, _
                    ByVal ErrLogFile As String, _
                    ByVal UserDefinedConnectString As String, _
                    Optional ByVal ConnectionTimeOut As Integer = 60)

        Try

            Me.m_blnShowMSG = ShowMSG
            Me.m_blnWriteLog = WriteLog

            ErrLogFile = ErrLogFile.Trim()
            m_strErrLogFile = ErrLogFile

            ' An empty string keeps any user-defined string set earlier.
            UserDefinedConnectString.Trim()
            If Not UserDefinedConnectString = String.Empty And _
                    Not UserDefinedConnectString = Nothing Then
                m_strUserDefinedString = UserDefinedConnectString
                m_blnUserDefinedString = True
            End If

            ' 0 or below keeps the current value.
            If ConnectionTimeOut > 0 Then
                m_intCnnTimeOut = ConnectionTimeOut
            End If

        Catch ex As Exception
            Call ClassErrorHandle(ex, "ClassParameters_Separate_Basic_UserDefinedConnectString")

            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This will reset the Database option.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose

        ' Assigning Nothing to an enum stores its zero value. No connection is held by this
        ' class, so connections returned by OpenConnection are not affected and must be closed
        ' by the caller.
        m_enumCnnDBOpt = Nothing

    End Sub

    ''' <summary>
    ''' This will set the value as Write Log file name with fullpath.
    ''' </summary>
    ''' <value>a string value as Write Log file name with fullpath</value>
    Public WriteOnly Property ErrLogFile() As String
        Set(ByVal Value As String)
            ' Unlike the other string setters, this one has no Try, so a Nothing value throws
            ' straight to the caller.
            Value = Value.Trim()
            m_strErrLogFile = Value
        End Set
    End Property

    ''' <summary>
    ''' This will set or return a option value of one dependence from this class.
    ''' </summary>
    ''' <value>return the one dependance from this class</value>
    Public Property ConnectDBOpt() As DBCnnOpt
        Get
            ' The value read here selects the Case in BuildupConnectionString. An unmatched
            ' value gives LastErr = -2.
            Return m_enumCnnDBOpt
        End Get

        Set(ByVal Value As DBCnnOpt)
            m_enumCnnDBOpt = Value
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database Driver name
    ''' </summary>
    ''' <value>string value as Database Driver name</value>
    Public Property Driver() As String
        Get
            Return m_strDrv
        End Get

        Set(ByVal Value As String)
            Try
                Value = Value.Trim()
                ' Most ODBC options require it and place it inside braces.
                m_strDrv = Value
            Catch ex As Exception
                Call ClassErrorHandle(ex, "Property_Driver")

                ' A Nothing value throws at Trim. The field then keeps its old value and
                ' LastErr becomes -1.
                If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                    m_intRtn = -1
                End If

            End Try
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database server name or IP address
    ''' </summary>
    ''' <value>String value as database server name or IP address</value>
    Public Property ServerName() As String
        Get
            Return m_strSvr
        End Get

        Set(ByVal Value As String)
            Try
                Value = Value.Trim()
                ' For the Oracle options this is the Data Source value.
                m_strSvr = Value
            Catch ex As Exception
                Call ClassErrorHandle(ex, "Property_ServerName")
                If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                    m_intRtn = -1
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database user ID name.
    ''' </summary>
    ''' <value>string value as the Database user ID name</value>
    Public Property UserID() As String
        Get
            Return m_strUsr
        End Get

        Set(ByVal Value As String)
            Try
                Value = Value.Trim()
                ' Most server options require it; the DSN, ODBC and OLE DB options leave it
                ' out when empty.
                m_strUsr = Value
            Catch ex As Exception
                Call ClassErrorHandle(ex, "Property_UserID")
                If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                    m_intRtn = -1
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database user password
    ''' </summary>
    ''' <value>String value as the database user password</value>
    Public Property UserPassword() As String
        Get
            Return m_strPwd
        End Get

        Set(ByVal Value As String)
            Try
                Value.Trim()
                ' Stored as given; options that include a password send it as it stands.
                m_strPwd = Value
            Catch ex As Exception
                Call ClassErrorHandle(ex, "Property_UserPassword")
                If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                    m_intRtn = -1
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database name.
    ''' </summary>
    ''' <value>string value as database name</value>
    Public Property ConnectDB() As String
        Get
            Return m_strDB
        End Get

        Set(ByVal Value As String)
            Try
                Value = Value.Trim()
                ' For DSN, text, Excel and Access options this holds a DSN name or a file or
                ' folder path rather than a database name.
                m_strDB = Value
            Catch ex As Exception
                Call ClassErrorHandle(ex, "Property_ConnectDB")
                If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                    m_intRtn = -1
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database provider name.
    ''' </summary>
    ''' <value>the string value as the Database provider name</value>
    Public Property Provider() As String
        Get
            Return m_strProvider
        End Get

        Set(ByVal Value As String)
            Try
                Value = Value.Trim()
                ' An empty provider selects the default for options that have one. The generic
                ' OLE DB option then fails with -8.
                m_strProvider = Value
            Catch ex As Exception
                Call ClassErrorHandle(ex, "Property_Provider")
                If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                    m_intRtn = -1
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database connection use encryption flag.
    ''' </summary>
    ''' <value>the boolean value will be the flag.</value>
    Public Property UseEncryption() As Boolean
        Get
            Return m_blnEncrypt
        End Get

        Set(ByVal Value As Boolean)
            ' Read only by the MSSQL_CLIENT option.
            m_blnEncrypt = Value
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database network library information.
    ''' </summary>
    ''' <value>the string value as the Database network library information.</value>
    Public Property Protocol() As String
        Get
            Return m_strProtocol
        End Get

        Set(ByVal Value As String)
            Try
                Value = Value.Trim()
                ' Read only by the MSSQL_CLIENT option, where an empty value means dbmssocn.
                m_strProtocol = Value
            Catch ex As Exception
                Call ClassErrorHandle(ex, "Property_Protocol")
                If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                    m_intRtn = -1
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database file extension for text database.
    ''' </summary>
    ''' <value>the string vlaue will be the Database file extension of text based database</value>
    Public Property FileExtension() As String
        Get
            Return m_strFileExtension
        End Get

        Set(ByVal Value As String)
            Try
                Value = Value.Trim()
                ' Read only by the text ODBC option, and added after the fixed extension list.
                m_strFileExtension = Value
            Catch ex As Exception
                Call ClassErrorHandle(ex, "Property_FileExtension")
                If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                    m_intRtn = -1
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This will return the last Integer error value from this class else return 0 as default value.
    ''' </summary>
    ''' <value>return the last integer error value</value>
    Public ReadOnly Property LastErr() As Integer
        Get
            ' 0 means no error, -1 means an unexpected exception, and -2 to -9 are the
            ' validation codes listed in CheckValidationError.
            Return m_intRtn
        End Get
    End Property

    ''' <summary>
    ''' This will set or return the bollean value of show message flag.
    ''' </summary>
    ''' <value>the boolean value as the show message flag</value>
    Public Property ShowMSG() As Boolean
        Get
            Return m_blnShowMSG
        End Get

        Set(ByVal Value As Boolean)
            ' Takes effect at the next handled error.
            m_blnShowMSG = Value
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the bollean value of Write log flag.
    ''' </summary>
    ''' <value>the boolean value as the write log file flag</value>
    Public Property WriteLog() As Boolean
        Get
            Return m_blnWriteLog
        End Get

        Set(ByVal Value As Boolean)
            ' Takes effect at the next handled error, provided a log path is set.
            m_blnWriteLog = Value
        End Set
    End Property

    ''' <summary>
    ''' This will return the System.Exception object as last exception.
    ''' </summary>
    ''' <value>the System.Exception object as last exception</value>
    Public ReadOnly Property LastException() As System.Exception
        Get
            ' This holds the last exception passed to ClassErrorHandle. It is not cleared by
            ' later successful calls.
            Return m_objException
        End Get
    End Property

    ''' <summary>
    ''' This will set ot return the Integer value as Database connection time out value.
    ''' </summary>
    ''' <value>the Integer time out value as the connection time out </value>
    Public Property ConnectionTimeOut() As Integer
        Get
            Return m_intCnnTimeOut
        End Get

        Set(ByVal Value As Integer)
            ' Unlike the constructors and ClassParameters, this setter accepts 0. Negative
            ' values are ignored and the previous timeout stays.
            If Value >= 0 Then
                m_intCnnTimeOut = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This will return the class name where has error or exception.
    ''' </summary>
    ''' <value>the string value of class name where have error or exection</value>
    Public ReadOnly Property ErrorSource() As String
        Get
            Return m_strErrorSource
        End Get
    End Property

    ''' <summary>
    ''' This will set or return the Database connection Port Number.
    ''' </summary>
    ''' <value>long value as the Database connection port number</value>
    Public Property PortNo() As Long
        Get
            Return m_lngPortNo
        End Get

        Set(ByVal Value As Long)
            ' Only positive values are stored. Once a port has been set, this property cannot
            ' put it back to 0, which the builder reads as the default port.
            If Value > 0 Then
                m_lngPortNo = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This will Set or Return the Database connection Integrated Security flag. 
    ''' </summary>
    ''' <value>boolean value as the network library integrated flag</value>
    Public Property UseIntegratedSecurity() As Boolean
        Get
            Return m_blnIntegratedSecurity
        End Get

        Set(ByVal Value As Boolean)
            ' Read by the SQL Server options and the Oracle client option.
            m_blnIntegratedSecurity = Value
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database connection exclusive open mode.
    ''' </summary>
    ''' <value>boolean value as the network library exclusive flag</value>
    Public Property UseExclusiveMode() As Boolean
        Get
            Return m_blnExclusiveMode
        End Get

        Set(ByVal Value As Boolean)
            ' Read only by the Visual FoxPro options.
            m_blnExclusiveMode = Value
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database network open mode.
    ''' </summary>
    ''' <value>integer value as the network open mode</value>
    Public Property OpenMode() As Integer
        Get
            Return m_intMSAccessOpenMode
        End Get

        Set(ByVal Value As Integer)
            ' No range check is done. Only the Access OLE DB option reads this value, and 0
            ' there means the default mode.
            m_intMSAccessOpenMode = Value
        End Set
    End Property

    ''' <summary>
    ''' This will set or return a string of Database user defined connection String.
    ''' </summary>
    ''' <value>String value as the database user defined connection string</value>
    Public Property UserDefinedConnectString() As String
        Get
            Return m_strUserDefinedString
        End Get

        Set(ByVal Value As String)
            Try
                Value.Trim()
                ' Assigning an empty string is silently ignored, so this property cannot
                ' switch back to the built-up connection string. A Nothing value throws at
                ' Trim and is handled as error -1.
                If Not Value = String.Empty And Not Value = Nothing Then
                    m_strUserDefinedString = Value
                    ' The flag stays True until InitializeVal runs.
                    m_blnUserDefinedString = True
                End If
            Catch ex As Exception
                Call ClassErrorHandle(ex, "Propety_UserDefinedConnectString")
                If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                    m_intRtn = -1
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This will set or return the Database connection Persist Security flag
    ''' </summary>
    ''' <value>the boollean value will be the Database connection persist security flag</value>
    Public Property PersistSecurityInfo() As Boolean
        Get
            Return m_blnPersistSecurity
        End Get

        Set(ByVal Value As Boolean)
            ' Written into the SQL Server option strings only; the text option always sends
            ' false.
            m_blnPersistSecurity = Value
        End Set
    End Property
#End Region

#Region "OpenDBConnection Privaite Procedure"

    ''' <summary>
    ''' This will set all the classwide variables to the startup values.
    ''' </summary>
    Private Sub InitializeVal()

        ' An empty log path turns off log writing in ClassErrorHandle even though WriteLog
        ' defaults to True.
        m_strErrLogFile = ""
        ' A value of 0 means no error. OpenConnection opens a connection only while the value
        ' is still 0.
        m_intRtn = m_cintDefaultErrorVal 'set to class default error return value
        m_enumCnnDBOpt = Nothing
        m_strDrv = ""
        m_strSvr = ""
        m_strUsr = ""
        m_strPwd = ""
        m_strDB = ""
        m_strProvider = ""
        m_blnEncrypt = False
        m_strProtocol = ""
        m_strFileExtension = ""
        m_blnShowMSG = False
        ' Logging is on by default, but nothing is written until a log path is supplied.
        m_blnWriteLog = True
        ' LastException stays Nothing until the first handled error.
        m_objException = Nothing
        ' 60 is the timeout written into the strings that carry a connect timeout key, and it
        ' is set on the ODBC connection object.
        m_intCnnTimeOut = cintDefaultTimeOutVal 'set to class default time out
        m_strErrorSource = ""
        ' 0 means no explicit port. The builder then appends 1433 for the SQL Server options
        ' and 3306 for the MySQL options.
        m_lngPortNo = 0 'MS SQL or Oracle db will use their default port numbers
        ' Integrated security defaults to on, which sends SSPI or trusted_connection=true
        ' unless the caller turns it off.
        m_blnIntegratedSecurity = True
        m_blnExclusiveMode = False
        ' 0 means no explicit open mode. The Access OLE DB option then sends Mode=3.
        m_intMSAccessOpenMode = 0 'MS Access db will use its default open mode
        m_blnUserDefinedString = False
        m_strUserDefinedString = ""
        ' Persist security info is written as true unless the caller turns it off.
        m_blnPersistSecurity = True 'MDAC default value is true.

    End Sub

#Region "Picking different database connection validation parameters"

    ''' <summary>
    ''' This will validated the parameters of MS SQL OLEDB database use odbc driver.
    ''' </summary>
    Private Sub Valid_MS_SQL_OLE_ODBC()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' Checks run in a fixed order: driver (-3), server (-4), database (-6), user (-5).
        ' Only the first missing setting is reported. For example, with both server and user
        ' empty, LastErr is -4.
        If blnValidOK Then
            ' A field holding Nothing would throw at Trim. The Try in the calling function
            ' catches that and the code becomes -1 instead of a validation code.
            m_strDrv.Trim()
            If m_strDrv = "" Or m_strDrv = Nothing Then
                blnValidOK = False
                m_intRtn = -3
            End If
        End If

        If blnValidOK Then
            m_strSvr.Trim()
            If m_strSvr = "" Or m_strSvr = Nothing Then
                blnValidOK = False
                m_intRtn = -4
            End If
        End If

        ' The database is checked before the user, so -6 is reported ahead of -5 when both are
        ' missing.
        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If

        If blnValidOK Then
            m_strUsr.Trim()
            If m_strUsr = "" Or m_strUsr = Nothing Then
                blnValidOK = False
                m_intRtn = -5
            End If
        End If

        ' The check covers every step above: the first code set here is raised.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the parameters of MS SQL server database use OLEDB driver.
    ''' </summary>
    Private Sub Valid_MS_SQL_OLEDB()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' Checks run in the order server, database, user. The password may be empty here.
        If blnValidOK Then
            m_strSvr.Trim()
            If m_strSvr = "" Or m_strSvr = Nothing Then
                blnValidOK = False
                m_intRtn = -4
            End If
        End If

        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If

        If blnValidOK Then
            m_strUsr.Trim()
            If m_strUsr = "" Or m_strUsr = Nothing Then
                blnValidOK = False
                m_intRtn = -5
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()


    End Sub

    ''' <summary>
    ''' This will validated the parameters of basic MS SQL server database and SQL server 2000 database use ODBC driver.
    ''' </summary>
    Private Sub Valid_MS_SQL()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' Checks run in the same order as Valid_MS_SQL_OLE_ODBC: driver, server, database,
        ' user.
        If blnValidOK Then
            m_strDrv.Trim()
            If m_strDrv = "" Or m_strDrv = Nothing Then
                blnValidOK = False
                m_intRtn = -3
            End If
        End If

        If blnValidOK Then
            m_strSvr.Trim()
            If m_strSvr = "" Or m_strSvr = Nothing Then
                blnValidOK = False
                m_intRtn = -4
            End If
        End If

        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If

        If blnValidOK Then
            m_strUsr.Trim()
            If m_strUsr = "" Or m_strUsr = Nothing Then
                blnValidOK = False
                m_intRtn = -5
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the parameters of MS SQL server, MS SQL 7 and MS SQL server 2000 version using Microsoft Net SQLClient library.
    ''' </summary>
    Private Sub Valid_MS_SQL_CLIENT()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' The .NET SQL client needs no driver. It checks server, database and user.
        If blnValidOK Then
            m_strSvr.Trim()
            If m_strSvr = "" Or m_strSvr = Nothing Then
                blnValidOK = False
                m_intRtn = -4
            End If
        End If

        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If

        If blnValidOK Then
            m_strUsr.Trim()
            If m_strUsr = "" Or m_strUsr = Nothing Then
                blnValidOK = False
                m_intRtn = -5
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the parameters of MS Acces database use ODBC driver.
    ''' </summary>
    Private Sub Valid_MS_ACCESS()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' Access over ODBC needs a driver, a database file and a user; no server is checked.
        ' Checks run in the order driver, database, user.
        If blnValidOK Then
            m_strDrv.Trim()
            If m_strDrv = "" Or m_strDrv = Nothing Then
                blnValidOK = False
                m_intRtn = -3
            End If
        End If
        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If
        If blnValidOK Then
            m_strUsr.Trim()
            If m_strUsr = "" Or m_strUsr = Nothing Then
                blnValidOK = False
                m_intRtn = -5
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the parameters of MS Acces database use Microsoft OLEDB provider.
    ''' </summary>
    Private Sub Valid_MS_ACCESS_OLEDB()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' Only the database file and the user are required. The provider has a default in the
        ' builder.
        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If
        If blnValidOK Then
            m_strUsr.Trim()
            If m_strUsr = "" Or m_strUsr = Nothing Then
                blnValidOK = False
                m_intRtn = -5
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the parameters of VFP dbc database use ODBC driver.
    ''' </summary>
    Private Sub Valid_VFP_DBC()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' FoxPro over ODBC needs only a driver and a database path.
        If blnValidOK Then
            m_strDrv.Trim()
            If m_strDrv = "" Or m_strDrv = Nothing Then
                blnValidOK = False
                m_intRtn = -3
            End If
        End If

        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the parameters of VFP dbf database use ODBC driver.
    ''' </summary>
    Private Sub Valid_VFP_DBF()

        Dim blnValidOK As Boolean
        blnValidOK = True

        If blnValidOK Then
            m_strDrv.Trim()
            If m_strDrv = "" Or m_strDrv = Nothing Then
                blnValidOK = False
                m_intRtn = -3
            End If
        End If

        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()


    End Sub

    ''' <summary>
    ''' This will validated the parameters of MS Excel work book use ODBC driver.
    ''' </summary>
    Private Sub Valid_MS_Excel()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' Excel over ODBC needs a driver and the workbook path from the database field.
        If blnValidOK Then
            m_strDrv.Trim()
            If m_strDrv = "" Or m_strDrv = Nothing Then
                blnValidOK = False
                m_intRtn = -3
            End If
        End If

        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()


    End Sub

    ''' <summary>
    ''' This will validated the parameters of MS Excel book and worksheet use Microsoft OLEDB driver.
    ''' </summary>
    Private Sub Valid_MS_Excel_OLEDB()

        Dim blnValidOK As Boolean
        blnValidOK = True


        ' The database file is the only required setting for this option.
        m_strDB.Trim()
        If m_strDB = "" Or m_strDB = Nothing Then
            blnValidOK = False
            m_intRtn = -6
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the parameters of MySQL database use OLEDB driver.
    ''' </summary>
    Private Sub Valid_MYSQL_OLEDB()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' MySQL over OLE DB checks in the order server, database, user.
        If blnValidOK Then
            m_strSvr.Trim()
            If m_strSvr = "" Or m_strSvr = Nothing Then
                blnValidOK = False
                m_intRtn = -4
            End If
        End If

        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If

        If blnValidOK Then
            m_strUsr.Trim()
            If m_strUsr = "" Or m_strUsr = Nothing Then
                blnValidOK = False
                m_intRtn = -5
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the parameters of MySQL database use ODBC driver.
    ''' </summary>
    Private Sub Valid_MYSQL_ODBC()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' MySQL over ODBC checks in the order driver, server, database, user.
        If blnValidOK Then
            m_strDrv.Trim()
            If m_strDrv = "" Or m_strDrv = Nothing Then
                blnValidOK = False
                m_intRtn = -3
            End If
        End If

        If blnValidOK Then
            m_strSvr.Trim()
            If m_strSvr = "" Or m_strSvr = Nothing Then
                blnValidOK = False
                m_intRtn = -4
            End If
        End If

        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If

        If blnValidOK Then
            m_strUsr.Trim()
            If m_strUsr = "" Or m_strUsr = Nothing Then
                blnValidOK = False
                m_intRtn = -5
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub


    ''' <summary>
    ''' This will validated the parameters of oracle database use OLEDB driver.
    ''' </summary>
    Private Sub Valid_ORACLE_OLEDB()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' Oracle over OLE DB needs a server and a user. The database name is not checked and
        ' is not used by the builder for this option.
        If blnValidOK Then
            m_strSvr.Trim()
            If m_strSvr = "" Or m_strSvr = Nothing Then
                blnValidOK = False
                m_intRtn = -4
            End If
        End If

        If blnValidOK Then
            m_strUsr.Trim()
            If m_strUsr = "" Or m_strUsr = Nothing Then
                blnValidOK = False
                m_intRtn = -5
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub


    ''' <summary>
    ''' This wil validated the parameters of oracle database use ODBC driver.
    ''' </summary>
    Private Sub Valid_ORACLE_ODBC()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' Oracle over ODBC needs a driver, a server and a user. The database name is neither
        ' checked nor sent.
        If blnValidOK Then
            m_strDrv.Trim()
            If m_strDrv = "" Or m_strDrv = Nothing Then
                blnValidOK = False
                m_intRtn = -3
            End If
        End If

        If blnValidOK Then
            m_strSvr.Trim()
            If m_strSvr = "" Or m_strSvr = Nothing Then
                blnValidOK = False
                m_intRtn = -4
            End If
        End If

        If blnValidOK Then
            m_strUsr.Trim()
            If m_strUsr = "" Or m_strUsr = Nothing Then
                blnValidOK = False
                m_intRtn = -5
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the parameters of oracle database use Client driver.
    ''' </summary>
    Private Sub Valid_ORACLE_CLIENT()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' The .NET Oracle client needs a server and a user. The password may be empty.
        If blnValidOK Then
            m_strSvr.Trim()
            If m_strSvr = "" Or m_strSvr = Nothing Then
                blnValidOK = False
                m_intRtn = -4
            End If
        End If

        If blnValidOK Then
            m_strUsr.Trim()
            If m_strUsr = "" Or m_strUsr = Nothing Then
                blnValidOK = False
                m_intRtn = -5
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the parameters of text database use ODBC driver.
    ''' </summary>
    Private Sub Valid_Text()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' A text source needs a driver and a folder path taken from the database field.
        If blnValidOK Then
            m_strDrv.Trim()
            If m_strDrv = "" Or m_strDrv = Nothing Then
                blnValidOK = False
                m_intRtn = -3
            End If
        End If

        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the parameters of Active X data source use ODBC driver.
    ''' </summary>
    Private Sub Valid_DSN()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' A DSN needs only its name, which is taken from the database field. User and password
        ' are optional.
        If blnValidOK Then
            m_strDB.Trim()
            If m_strDB = "" Or m_strDB = Nothing Then
                blnValidOK = False
                m_intRtn = -6
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the Database user defined connection string.
    ''' </summary>
    Private Sub Valid_UserDefinedString()

        ' Same emptiness rule as the setters use for this string.
        m_strUserDefinedString.Trim()
        ' Error -7 is set here only if the string is empty. OpenConnection calls this only
        ' when the flag is True, and the flag is set only for non-empty strings.
        If m_strUserDefinedString = "" Or m_strUserDefinedString = Nothing Then
            m_intRtn = -7
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the Database parameters using OLEDB.
    ''' </summary>
    Private Sub Valid_OLEDB()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' A provider is required for the generic OLE DB option because the builder supplies no
        ' default for it.
        If blnValidOK Then
            m_strProvider.Trim()
            If m_strProvider = "" Or m_strProvider = Nothing Then
                blnValidOK = False
                m_intRtn = -8
            End If
        End If

        ' The server and database checks run only after the provider check passes, so -8 takes
        ' priority over -9.
        If blnValidOK Then
            m_strSvr.Trim()
            m_strDB.Trim()
            ' The -9 code fires only when both server and database are empty, so either one
            ' alone satisfies this check. The builder then picks the keys from whichever of
            ' the two is present.
            If (m_strSvr = "" Or m_strSvr = Nothing) AndAlso _
                (m_strDB = "" Or m_strDB = Nothing) Then
                blnValidOK = False
                m_intRtn = -9
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()

    End Sub

    ''' <summary>
    ''' This will validated the Database parameters using ODBC.
    ''' </summary>
    Private Sub Valid_ODBC()

        Dim blnValidOK As Boolean
        blnValidOK = True

        ' A driver is required for the generic ODBC option, and it is placed inside braces by
        ' the builder.
        If blnValidOK Then
            m_strDrv.Trim()
            If m_strDrv = "" Or m_strDrv = Nothing Then
                blnValidOK = False
                m_intRtn = -3
            End If
        End If

        ' The driver check runs first, so a missing driver is reported as -3 even when the
        ' server and database are also empty.
        If blnValidOK Then
            m_strSvr.Trim()
            m_strDB.Trim()
            If (m_strSvr = "" Or m_strSvr = Nothing) AndAlso _
                (m_strDB = "" Or m_strDB = Nothing) Then
                blnValidOK = False
                m_intRtn = -9
            End If
        End If

        ' The code set above is raised here.
        Call CheckValidationError()


    End Sub
    ''' <summary>
    ''' This will return the validation error message.
    ''' </summary>
    Private Sub CheckValidationError()


        ' This reads m_intRtn as the calling Valid_ routine left it. Any value from -2 to -9
        ' already held there raises its message, even if the current fields are all set. The
        ' values 0 and -1, and anything outside -2 to -9, return without throwing. The thrown
        ' exception is meant to be caught by the Try in BuildupConnectionString or
        ' OpenConnection.
        Select Case m_intRtn
            Case -2
                ' The message text is what ClassErrorHandle logs and shows, so it should name
                ' the missing setting.
                Throw New System.Exception("No match database option found for connection!")
            Case -3
                Throw New System.Exception("No driver information provided for connection!")
            Case -4
                Throw New System.Exception("No server name provided for connection!")
            Case -5
                Throw New System.Exception("No user id provided for connection!")
            Case -6
                Throw New System.Exception("No database name provided for connection!")
            Case -7
                ' The -7 message is raised only by Valid_UserDefinedString.
                Throw New System.Exception("Empty connection string used!")
            Case -8
                ' The -8 message is raised only by Valid_OLEDB.
                Throw New System.Exception("No provider information provided for connection!")
            Case -9
                Throw New System.Exception("No database and server provided for connection!")

        End Select

    End Sub

#End Region

#End Region

#Region "OpenDBConnection Public Functions"

    ''' <summary>
    ''' This will build up the Database connection string with parameters and dependency databases option provided.
    ''' </summary>
    ''' <returns>return the Database connection string</returns>
    Public Function BuildupConnectionString() As String

        ' The procedure name is passed to ClassErrorHandle, and the log and message box show
        ' it.
        Dim strProcName As String = "BuildupConnectionString"
        Dim strConnectString As String = ""
        Dim stbConnect As System.Text.StringBuilder
        ' The builder starts with room for 128 characters and grows as needed, so longer
        ' connection strings still fit.
        stbConnect = New StringBuilder(128)


        Try
            ' Each build starts clean, so only a setting missing now is reported.
            m_intRtn = m_cintDefaultErrorVal

            ' Every case except the Visual FoxPro OLE DB option and Case Else starts by
            ' calling its Valid_ routine. That routine throws before anything is appended when
            ' a required field is empty.
            Select Case m_enumCnnDBOpt
                ' Driver, server, database and user have been checked before this point.
                Case DBCnnOpt.MS_SQL_OLE_ODBC
                    Call Valid_MS_SQL_OLE_ODBC()
                    ' The provider key comes first and the driver follows in braces.
                    stbConnect.Append("Provider=")
                    m_strProvider.Trim()
                    ' An empty provider falls back to MSDASQL, which routes the ODBC driver
                    ' through OLE DB.
                    If m_strProvider = "" Then
                        stbConnect.Append("MSDASQL")
                    Else
                        stbConnect.Append(m_strProvider)
                    End If
                    stbConnect.Append(";driver=")
                    stbConnect.Append("{")
                    stbConnect.Append(m_strDrv)
                    stbConnect.Append("}")
                    stbConnect.Append(";server=")
                    stbConnect.Append(m_strSvr)
                    stbConnect.Append(",")
                    ' The port goes after a comma in the server value. For example, server
                    ' "db01" with port 0 gives "server=db01,1433", and with port 1500 it gives
                    ' "server=db01,1500".
                    If m_lngPortNo = 0 Then
                        stbConnect.Append(clngMSSQLPortNo)
                    Else
                        stbConnect.Append(m_lngPortNo)
                    End If
                    stbConnect.Append(";database=")
                    stbConnect.Append(m_strDB)
                    stbConnect.Append(";uid=")
                    stbConnect.Append(m_strUsr)
                    stbConnect.Append(";pwd=")
                    stbConnect.Append(m_strPwd)
                    stbConnect.Append(";trusted_connection=")
                    ' The uid and pwd keys are added whatever this flag says, so the driver
                    ' receives both the credentials and the trusted_connection setting.
                    If m_blnIntegratedSecurity = True Then
                        stbConnect.Append("true")
                    Else
                        stbConnect.Append("false")
                    End If
                    stbConnect.Append(";persist security info=")
                    If m_blnPersistSecurity Then
                        stbConnect.Append("true")
                    Else
                        stbConnect.Append("false")
                    End If
                ' Server, database and user have been checked before this point.
                Case DBCnnOpt.MS_SQL_OLEDB
                    Call Valid_MS_SQL_OLEDB()
                    ' An empty provider defaults to sqloledb.
                    stbConnect.Append("Provider=")
                    m_strProvider.Trim()
                    If m_strProvider = "" Then
                        stbConnect.Append("sqloledb")
                    Else
                        stbConnect.Append(m_strProvider)
                    End If
                    stbConnect.Append(";Data Source=")
                    stbConnect.Append(m_strSvr)
                    stbConnect.Append(",")
                    If m_lngPortNo = 0 Then
                        stbConnect.Append(clngMSSQLPortNo)
                    Else
                        stbConnect.Append(m_lngPortNo)
                    End If
                    stbConnect.Append(";Initial Catalog=")
                    stbConnect.Append(m_strDB)
                    stbConnect.Append(";User Id=")
                    stbConnect.Append(m_strUsr)
                    stbConnect.Append(";Password=")
                    stbConnect.Append(m_strPwd)
                    stbConnect.Append(";connect timeout=")
                    ' The timeout is sent in the string for this option, since the OLE DB
                    ' overload does not set it on the connection object.
                    stbConnect.Append(m_intCnnTimeOut)
                    stbConnect.Append(";integrated security=")
                    ' SSPI asks for Windows authentication. When this flag is False, the User
                    ' Id and Password above are used.
                    If m_blnIntegratedSecurity = True Then
                        stbConnect.Append("SSPI")
                    Else
                        stbConnect.Append("false")
                    End If
                    stbConnect.Append(";persist security info=")
                    If m_blnPersistSecurity Then
                        stbConnect.Append("true")
                    Else
                        stbConnect.Append("false")
                    End If
                ' Driver, server, database and user have been checked before this point.
                Case DBCnnOpt.MS_SQL
                    Call Valid_MS_SQL()
                    ' This option sends no provider key, so it suits a direct ODBC connection.
                    stbConnect.Append("driver=")
                    stbConnect.Append("{")
                    stbConnect.Append(m_strDrv)
                    stbConnect.Append("}")
                    stbConnect.Append(";server=")
                    stbConnect.Append(m_strSvr)
                    stbConnect.Append(",")
                    If m_lngPortNo = 0 Then
                        stbConnect.Append(clngMSSQLPortNo)
                    Else
                        stbConnect.Append(m_lngPortNo)
                    End If
                    stbConnect.Append(";database=")
                    stbConnect.Append(m_strDB)
                    stbConnect.Append(";uid=")
                    stbConnect.Append(m_strUsr)
                    stbConnect.Append(";pwd=")
                    stbConnect.Append(m_strPwd)
                    stbConnect.Append(";trusted_connection=")
                    ' Integrated security is written as true or false rather than SSPI for
                    ' this ODBC form.
                    If m_blnIntegratedSecurity = True Then
                        stbConnect.Append("true")
                    Else
                        stbConnect.Append("false")
                    End If
                    stbConnect.Append(";persist security info=")
                    If m_blnPersistSecurity Then
                        stbConnect.Append("true")
                    Else
                        stbConnect.Append("false")
                    End If
                ' Server, database and user have been checked before this point.
                Case DBCnnOpt.MS_SQL_CLIENT
                    Call Valid_MS_SQL_CLIENT()
                    stbConnect.Append("Network Library=")
                    m_strProtocol.Trim()
                    ' An empty protocol defaults to dbmssocn.
                    If m_strProtocol = "" Then
                        stbConnect.Append("dbmssocn")
                    Else
                        stbConnect.Append(m_strProtocol)
                    End If
                    stbConnect.Append(";Data Source=")
                    stbConnect.Append(m_strSvr)
                    stbConnect.Append(",")
                    If m_lngPortNo = 0 Then
                        stbConnect.Append(clngMSSQLPortNo)
                    Else
                        stbConnect.Append(m_lngPortNo)
                    End If
                    ' User ID and Password are sent even when integrated security is on. The
                    ' integrated security key below decides which one the provider uses.
                    stbConnect.Append(";User ID=")
                    stbConnect.Append(m_strUsr)
                    stbConnect.Append(";Password=")
                    stbConnect.Append(m_strPwd)
                    stbConnect.Append(";database=")
                    stbConnect.Append(m_strDB)
                    stbConnect.Append(";connect timeout=")
                    stbConnect.Append(m_intCnnTimeOut)
                    ' The Encrypt key is added only when the flag is set. Otherwise it is left
                    ' out and the provider's default applies.
                    If m_blnEncrypt Then
                        stbConnect.Append(";Encrypt=yes")
                    End If
                    stbConnect.Append(";integrated security=")
                    If m_blnIntegratedSecurity = True Then
                        stbConnect.Append("SSPI")
                    Else
                        stbConnect.Append("false")
                    End If
                    stbConnect.Append(";persist security info=")
                    If m_blnPersistSecurity Then
                        stbConnect.Append("true")
                    Else
                        stbConnect.Append("false")
                    End If
                ' Driver, database file and user have been checked before this point.
                Case DBCnnOpt.MS_ACCESS
                    Call Valid_MS_ACCESS()
                    ' The database file path is sent last, as dbq.
                    stbConnect.Append("driver=")
                    stbConnect.Append("{")
                    stbConnect.Append(m_strDrv)
                    stbConnect.Append("}")
                    stbConnect.Append(";uid=")
                    stbConnect.Append(m_strUsr)
                    stbConnect.Append(";pwd=")
                    stbConnect.Append(m_strPwd)
                    stbConnect.Append(";dbq=")
                    stbConnect.Append(m_strDB)
                ' Database file and user have been checked before this point.
                Case DBCnnOpt.MS_ACCESS_OLEDB
                    Call Valid_MS_ACCESS_OLEDB()
                    stbConnect.Append("Provider=")
                    m_strProvider.Trim()
                    If m_strProvider = "" Then
                        ' An empty provider defaults to Microsoft.Jet.OLEDB.4.0.
                        stbConnect.Append("Microsoft.Jet.OLEDB.4.0")
                    Else
                        stbConnect.Append(m_strProvider)
                    End If
                    stbConnect.Append(";Data Source=")
                    stbConnect.Append(m_strDB)
                    stbConnect.Append(";User Id=")
                    stbConnect.Append(m_strUsr)
                    ' The password is sent as the Jet database password rather than a user
                    ' password, while User Id goes separately.
                    stbConnect.Append(";Jet OLEDB:Database Password=")
                    stbConnect.Append(m_strPwd)
                    stbConnect.Append(";Mode=")
                    ' An open mode of 0 is sent as 3. Any other value, including a negative
                    ' one, is sent unchanged.
                    If m_intMSAccessOpenMode = 0 Then
                        stbConnect.Append(cintAccessReadWrite)
                    Else
                        stbConnect.Append(m_intMSAccessOpenMode)
                    End If
                ' Driver and database have been checked before this point.
                Case DBCnnOpt.VFP_DBC
                    Call Valid_VFP_DBC()
                    stbConnect.Append("driver=")
                    stbConnect.Append("{")
                    stbConnect.Append(m_strDrv)
                    stbConnect.Append("}")
                    ' sourceType tells the driver whether sourceDB is a database container or
                    ' a folder of free tables, so DBC and DBF must not be swapped.
                    stbConnect.Append(";sourceType=DBC")
                    stbConnect.Append(";sourceDB=")
                    stbConnect.Append(m_strDB)
                    ' Exclusive mode is always written out as yes or no, never left to the
                    ' driver default.
                    If m_blnExclusiveMode Then
                        stbConnect.Append(";exclusive=yes")
                    Else
                        stbConnect.Append(";exclusive=no")
                    End If
                ' Driver and folder have been checked before this point.
                Case DBCnnOpt.VFP_DBF
                    Call Valid_VFP_DBF()
                    stbConnect.Append("driver=")
                    stbConnect.Append("{")
                    stbConnect.Append(m_strDrv)
                    stbConnect.Append("}")
                    ' For DBF the sourceDB value is read as a folder of free tables rather
                    ' than a container file.
                    stbConnect.Append(";sourceType=DBF")
                    stbConnect.Append(";sourceDB=")
                    stbConnect.Append(m_strDB)
                    If m_blnExclusiveMode Then
                        stbConnect.Append(";exclusive=yes")
                    Else
                        stbConnect.Append(";exclusive=no")
                    End If
                ' The provider default applies when Provider is empty.
                Case DBCnnOpt.VFP_OLEDB
                    stbConnect.Append("Provider=")
                    ' An empty provider defaults to vfpoledb.1.
                    If m_strProvider = "" Then
                        stbConnect.Append("vfpoledb.1")
                    Else
                        stbConnect.Append(m_strProvider)
                    End If
                    stbConnect.Append(";Data Source=")
                    stbConnect.Append(m_strDB)
                    stbConnect.Append(";Exclusive=")
                    If m_blnExclusiveMode Then
                        stbConnect.Append("yes")
                    Else
                        stbConnect.Append("no")
                    End If
                    ' Nulls and the collating sequence are fixed for this option and cannot be
                    ' changed through the class.
                    stbConnect.Append(";Nulls=false")
                    ' MACHINE is always sent as the collating sequence.
                    stbConnect.Append(";Collating Sequence=MACHINE")
                ' Driver and workbook path have been checked before this point.
                Case DBCnnOpt.MS_EXCEL
                    Call Valid_MS_Excel()
                    stbConnect.Append("driver=")
                    stbConnect.Append("{")
                    stbConnect.Append(m_strDrv)
                    stbConnect.Append("}")
                    ' The value 790 is sent as driverid.
                    stbConnect.Append(";driverid=790;")
                    stbConnect.Append(";dbq=")
                    stbConnect.Append(m_strDB)
                ' The workbook path has been checked before this point.
                Case DBCnnOpt.MS_EXCEL_OLEDB
                    Call Valid_MS_Excel_OLEDB()
                    ' The provider is fixed for this option, so any Provider value is ignored.
                    ' The Extended Properties value is wrapped in doubled quotes so that its
                    ' inner semicolons stay inside one key.
                    stbConnect.Append("Provider=Microsoft.Jet.OLEDB.4.0")
                    stbConnect.Append(";Data Source=")
                    stbConnect.Append(m_strDB)
                    ' HDR=Yes is always sent, so the first worksheet row is read as column
                    ' names.
                    stbConnect.Append(";Extended Properties=""Excel 8.0;HDR=Yes;"";")
                ' Server, database and user have been checked before this point.
                Case DBCnnOpt.MYSQL_OLEDB
                    Call Valid_MYSQL_OLEDB()
                    stbConnect.Append("Provider=")
                    m_strProvider.Trim()
                    If m_strProvider = "" Then
                        ' An empty provider defaults to MySQLProv.
                        stbConnect.Append("MySQLProv")
                    Else
                        stbConnect.Append(m_strProvider)
                    End If
                    stbConnect.Append(";Data Source=")
                    ' The database name is sent twice, once as Data Source and once as db.
                    stbConnect.Append(m_strDB)
                    stbConnect.Append(";server=")
                    stbConnect.Append(m_strSvr)
                    stbConnect.Append(";Port=")
                    If m_lngPortNo = 0 Then
                        ' Port 0 gives the MySQL default 3306. For example, server "m1" gives
                        ' "server=m1;Port=3306".
                        stbConnect.Append(clngMYSQLPortNo)
                    Else
                        stbConnect.Append(m_lngPortNo)
                    End If
                    stbConnect.Append(";db=")
                    stbConnect.Append(m_strDB)
                    stbConnect.Append(";user=")
                    stbConnect.Append(m_strUsr)
                    stbConnect.Append(";password=")
                    stbConnect.Append(m_strPwd)
                    stbConnect.Append(";connect timeout=")
                    stbConnect.Append(m_intCnnTimeOut)
                ' The driver, server, database and user have all been checked before this
                ' point.
                Case DBCnnOpt.MYSQL_ODBC
                    Call Valid_MYSQL_ODBC()
                    ' The driver name is wrapped in braces, as for the other ODBC options.
                    stbConnect.Append("Driver={")
                    stbConnect.Append(m_strDrv)
                    stbConnect.Append("}")
                    stbConnect.Append(";Server=")
                    stbConnect.Append(m_strSvr)
                    stbConnect.Append(";Port=")
                    If m_lngPortNo = 0 Then
                        stbConnect.Append(clngMYSQLPortNo)
                    Else
                        stbConnect.Append(m_lngPortNo)
                    End If
                    ' The Option and Stmt values are fixed, and Stmt is sent empty.
                    stbConnect.Append(";Option=131072")
                    stbConnect.Append(";Stmt=")
                    ' The database is sent after the fixed Option and Stmt keys.
                    stbConnect.Append(";Database=")
                    stbConnect.Append(m_strDB)
                    stbConnect.Append(";Uid=")
                    stbConnect.Append(m_strUsr)
                    stbConnect.Append(";Pwd=")
                    stbConnect.Append(m_strPwd)
                ' Server and user have been checked before this point.
                Case DBCnnOpt.ORACLE_OLEDB
                    Call Valid_ORACLE_OLEDB()
                    stbConnect.Append("Provider=")
                    m_strProvider.Trim()
                    If m_strProvider = "" Then
                        ' An empty provider defaults to OraOLEDB.Oracle.
                        stbConnect.Append("OraOLEDB.Oracle")
                    Else
                        stbConnect.Append(m_strProvider)
                    End If
                    stbConnect.Append(";Data Source=")
                    stbConnect.Append(m_strSvr)
                    stbConnect.Append(";User Id=")
                    stbConnect.Append(m_strUsr)
                    stbConnect.Append(";Password=")
                    stbConnect.Append(m_strPwd)
                    ' oledb.net=true is always appended for this option.
                    stbConnect.Append(";oledb.net=true")
                ' Driver, server and user have been checked before this point.
                Case DBCnnOpt.ORACLE_ODBC
                    Call Valid_ORACLE_ODBC()
                    stbConnect.Append("Driver={")
                    stbConnect.Append(m_strDrv)
                    stbConnect.Append("}")
                    stbConnect.Append(";Server=")
                    ' Only server, uid and pwd are sent. The database field is not used for
                    ' this option.
                    stbConnect.Append(m_strSvr)
                    stbConnect.Append(";uid=")
                    stbConnect.Append(m_strUsr)
                    stbConnect.Append(";pwd=")
                    stbConnect.Append(m_strPwd)
                ' Server and user have been checked before this point.
                Case DBCnnOpt.ORACLE_CLIENT
                    Call Valid_ORACLE_CLIENT()
                    ' The server value is used as the Oracle Data Source. No port or database
                    ' name is added.
                    stbConnect.Append("Data Source=")
                    stbConnect.Append(m_strSvr)
                    stbConnect.Append(";User Id=")
                    stbConnect.Append(m_strUsr)
                    stbConnect.Append(";Password=")
                    stbConnect.Append(m_strPwd)
                    stbConnect.Append(";Integrated Security=")
                    ' StringBuilder.Append on a Boolean writes "True" or "False".
                    stbConnect.Append(m_blnIntegratedSecurity)
                ' The DSN name has been checked before this point.
                Case DBCnnOpt.DSN
                    Call Valid_DSN()
                    stbConnect.Append("dsn=")
                    ' The database field carries the DSN name.
                    stbConnect.Append(m_strDB)

                    m_strUsr.Trim()
                    ' uid and pwd are added only when they are non-empty, so a DSN can rely on
                    ' credentials stored in its own definition.
                    If Not m_strUsr = "" And Not m_strUsr = Nothing Then
                        stbConnect.Append(";uid=")
                        stbConnect.Append(m_strUsr)
                    End If

                    m_strPwd.Trim()
                    If Not m_strPwd = "" And Not m_strPwd = Nothing Then
                        stbConnect.Append(";pwd=")
                        stbConnect.Append(m_strPwd)
                    End If
                ' Driver and folder have been checked before this point.
                Case DBCnnOpt.TEXT
                    Call Valid_Text()
                    stbConnect.Append("driver=")
                    stbConnect.Append("{")
                    stbConnect.Append(m_strDrv)
                    stbConnect.Append("}")
                    ' The database field carries the folder holding the text files.
                    stbConnect.Append(";dbq=")
                    stbConnect.Append(m_strDB)
                    stbConnect.Append(";extensions=")
                    ' The extension list always starts with asc,csv,tab,txt, and any
                    ' FileExtension is added after them. For example, "dat" gives
                    ' "extensions=asc,csv,tab,txt,dat".
                    stbConnect.Append("asc,csv,tab,txt")
                    m_strFileExtension.Trim()
                    ' An empty FileExtension adds nothing, so the list ends at txt.
                    If Not m_strFileExtension = "" And Not m_strFileExtension = Nothing Then
                        stbConnect.Append(",")
                        stbConnect.Append(m_strFileExtension)
                    End If
                    ' persist security info is always false for text files, whatever
                    ' PersistSecurityInfo holds.
                    stbConnect.Append(";persist security info=false")

                ' The driver and at least one of server or database have been checked before
                ' this point.
                Case DBCnnOpt.ODBC
                    Call Valid_ODBC()
                    ' The driver is always written first in braces, before the server or file
                    ' keys.
                    stbConnect.Append("driver=")
                    stbConnect.Append("{")
                    stbConnect.Append(m_strDrv)
                    stbConnect.Append("}")
                    m_strSvr.Trim()
                    ' With no server, the database value is sent as dbq, which is the
                    ' file-based form. With a server, server= is used and database= is added
                    ' only when a database is given. Valid_ODBC has already ensured at least
                    ' one of the two is set.
                    If m_strSvr = "" Or m_strSvr = Nothing Then
                        If Not m_strDB = "" And Not m_strDB = Nothing Then
                            stbConnect.Append(";dbq=")
                            stbConnect.Append(m_strDB)
                        End If
                    Else
                        stbConnect.Append(";server=")
                        stbConnect.Append(m_strSvr)
                        m_strDB.Trim()
                        If Not m_strDB = "" And Not m_strDB = Nothing Then
                            stbConnect.Append(";database=")
                            stbConnect.Append(m_strDB)
                        End If
                    End If
                    m_strUsr.Trim()
                    ' An empty user is left out, so drivers that take no login still receive a
                    ' valid string.
                    If Not m_strUsr = "" And Not m_strUsr = Nothing Then
                        stbConnect.Append(";uid=")
                        stbConnect.Append(m_strUsr)
                    End If
                    m_strPwd.Trim()
                    If Not m_strPwd = "" And Not m_strPwd = Nothing Then
                        stbConnect.Append(";pwd=")
                        stbConnect.Append(m_strPwd)
                    End If
                ' The provider and at least one of server or database have been checked before
                ' this point.
                Case DBCnnOpt.OLEDB
                    Call Valid_OLEDB()
                    stbConnect.Append("Provider=")
                    ' No default provider is supplied for this option. Valid_OLEDB has already
                    ' thrown -8 if m_strProvider was empty.
                    stbConnect.Append(m_strProvider)
                    m_strSvr.Trim()
                    m_strDB.Trim()
                    ' The keys depend on which values are set. With only a database, it
                    ' becomes Data Source. With only a server, the server becomes Data Source.
                    ' With both, they go out as Server and Database. For example, server "s1"
                    ' with database "d1" gives "Provider=p;Server=s1;Database=d1".
                    If m_strSvr = "" Or m_strSvr = Nothing Then
                        If Not m_strDB = "" And Not m_strDB = Nothing Then
                            stbConnect.Append(";Data Source=")
                            stbConnect.Append(m_strDB)
                        End If
                    Else
                        If m_strDB = "" Or m_strDB = Nothing Then
                            stbConnect.Append(";Data Source=")
                            stbConnect.Append(m_strSvr)
                        Else
                            stbConnect.Append(";Server=")
                            stbConnect.Append(m_strSvr)
                            If Not m_strDB = "" And Not m_strDB = Nothing Then
                                stbConnect.Append(";Database=")
                                stbConnect.Append(m_strDB)
                            End If
                        End If
                    End If
                    ' User and password are appended after whichever data source keys were
                    ' chosen above.
                    m_strUsr.Trim()
                    If Not m_strUsr = "" And Not m_strUsr = Nothing Then
                        stbConnect.Append(";User Id=")
                        stbConnect.Append(m_strUsr)
                    End If
                    m_strPwd.Trim()
                    ' An empty password is left out entirely rather than sent as an empty
                    ' value.
                    If Not m_strPwd = "" And Not m_strPwd = Nothing Then
                        stbConnect.Append(";Password=")
                        stbConnect.Append(m_strPwd)
                    End If
                Case Else
                    ' Any option value without a case of its own ends here with -2. The throw
                    ' is caught by this function's own Catch, so the caller gets a return
                    ' value and LastErr = -2 rather than an exception.
                    m_intRtn = -2
                    ' The exception carries the message "No match database option found for
                    ' connection!", which is what gets logged and shown.
                    Call CheckValidationError()
            End Select


        Catch ex As Exception
            Call ClassErrorHandle(ex, strProcName)
            ' Validation codes -2 through -9 pass through unchanged, so LastErr still says
            ' which setting was missing. Anything else becomes -1, including 0 and
            ' out-of-range values. For example, a missing server sets -4 before the throw, and
            ' -4 stays. A driver exception thrown while m_intRtn is 0 turns it into -1.
            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If
            ' The length check avoids calling Remove on an empty builder.
            If stbConnect.Length > 0 Then
                ' This runs only in the failure path, after the error has already been
                ' recorded.
                stbConnect.Remove(0, stbConnect.Length - 1)
            End If

        Finally
            ' Finally runs on both the success and the failure path, so the function always
            ' returns the builder's text. OpenConnection decides whether to open by looking at
            ' m_intRtn, not at this string. Other callers should check LastErr before using
            ' the result.
            strConnectString = stbConnect.ToString()
        End Try
        ' The builder is released after its text has been copied out in Finally.
        stbConnect = Nothing

        Return strConnectString
    End Function

    ''' <summary>
    ''' This will create and open a Database connection.
    ''' </summary>
    ''' <param name="cn">a database connection</param>
    Public Sub OpenConnection(ByRef cn As SqlClient.SqlConnection)

        ' The name tells which overload failed.
        Dim strProcName As String = "OpenConnection_MSSQL"
        Dim strConnectString As String = ""

        Try

            ' Any connection passed in is closed and disposed first, and errors from that
            ' cleanup are ignored. The caller's variable is always Nothing before the new
            ' connection is built. It is never reused.
            If Not cn Is Nothing Then
                ' Close is called only when the connection is not already closed, and Dispose
                ' follows in every case.
                If Not cn.State = ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End If

        Catch
        Finally
            ' Because cn is ByRef, the caller's own variable is cleared here. If validation or
            ' Open fails later, the caller gets back Nothing rather than the old connection.
            cn = Nothing
        End Try

        Try
            ' Each open starts clean, so a code left by an earlier failed call does not block it.
            m_intRtn = m_cintDefaultErrorVal

            ' Once a non-empty user-defined string has been set, it replaces the built-up
            ' string for every OpenConnection overload. The ConnectDBOpt setting and the
            ' separate fields are then ignored. The flag is set True only when a non-empty
            ' string is assigned, and only InitializeVal sets it back to False.
            If m_blnUserDefinedString Then
                Call Valid_UserDefinedString()
                strConnectString = m_strUserDefinedString
            Else
                ' BuildupConnectionString handles its own errors, so a missing setting shows
                ' up as a nonzero m_intRtn rather than as an exception here.
                strConnectString = BuildupConnectionString()
            End If

            ' The string is used here only after the code check, so an empty result still
            ' never reaches Open.
            strConnectString.Trim()
            ' The connection is opened only while m_intRtn is still 0, that is when this call
            ' found nothing missing.
            If m_intRtn = m_cintDefaultErrorVal Then
                ' The SqlClient overload does not set ConnectionTimeout separately; only the
                ' connect timeout key in the string applies.
                cn = New SqlClient.SqlConnection
                cn.ConnectionString = strConnectString
                ' Open errors from the provider land in the Catch below and become -1 unless a
                ' validation code is already held.
                cn.Open()
            End If
        Catch ex As Exception
            ' The procedure name tells which overload failed.
            Call ClassErrorHandle(ex, strProcName)
            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If

            ' On any failure the half-built connection is closed and disposed, and the caller
            ' receives Nothing. On success the caller owns the open connection and must close
            ' it; this class keeps no reference to it.
            If Not cn Is Nothing Then
                ' The same close-then-dispose order as the cleanup at the start is used here.
                If Not cn.State = ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End If
            ' The caller receives Nothing after any failure.
            cn = Nothing
        End Try



    End Sub

    ''' <summary>
    ''' This will create and open a Database connection.
    ''' </summary>
    ''' <param name="cn">a database connection</param>
    Public Sub OpenConnection(ByRef cn As OleDbConnection)

        ' The name tells which overload failed.
        Dim strProcName As String = "OpenConnection_OLEDB"
        Dim strConnectString As String = ""

        Try

            If Not cn Is Nothing Then
                If Not cn.State = ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End If

        Catch
        Finally
            cn = Nothing
        End Try

        Try
            ' Each open starts clean, as in the SqlClient overload.
            m_intRtn = m_cintDefaultErrorVal

            ' The user-defined string is checked only for emptiness. Its contents are passed
            ' to the connection as they are.
            If m_blnUserDefinedString Then
                Call Valid_UserDefinedString()
                strConnectString = m_strUserDefinedString
            Else
                strConnectString = BuildupConnectionString()
            End If

            ' Same check as the SqlClient overload: the code, not the string, decides whether
            ' to open.
            strConnectString.Trim()
            If m_intRtn = m_cintDefaultErrorVal Then
                cn = New OleDbConnection
                cn.ConnectionString = strConnectString
                ' A connection is created only after the string has been built and m_intRtn is
                ' still 0.
                cn.Open()
            End If
        Catch ex As Exception
            Call ClassErrorHandle(ex, strProcName)
            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If

            If Not cn Is Nothing Then
                If Not cn.State = ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End If
            ' The caller receives Nothing after any failure.
            cn = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' This will create and open a Database connection.
    ''' </summary>
    ''' <param name="cn">a database connection</param>
    Public Sub OpenConnection(ByRef cn As System.Data.Odbc.OdbcConnection)

        ' The procedure names differ per overload so the log shows which connection type
        ' failed.
        Dim strProcName As String = "OpenDBConnection_ODBC"
        Dim strConnectString As String = ""

        Try

            If Not cn Is Nothing Then
                If Not cn.State = ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End If

        Catch
        Finally
            cn = Nothing
        End Try

        Try
            ' Each open starts clean, as in the SqlClient overload.
            m_intRtn = m_cintDefaultErrorVal

            If m_blnUserDefinedString Then
                Call Valid_UserDefinedString()
                strConnectString = m_strUserDefinedString
            Else
                strConnectString = BuildupConnectionString()
            End If

            ' Same check as the SqlClient overload: the code, not the string, decides whether
            ' to open.
            strConnectString.Trim()
            If m_intRtn = m_cintDefaultErrorVal Then
                cn = New System.Data.Odbc.OdbcConnection
                cn.ConnectionString = strConnectString
                ' Only the ODBC overload copies m_intCnnTimeOut onto the connection object.
                ' The SqlClient, OLE DB and Oracle overloads get a timeout only if the
                ' connection string itself carries one.
                cn.ConnectionTimeout = m_intCnnTimeOut
                cn.Open()
            End If
        Catch ex As Exception
            Call ClassErrorHandle(ex, strProcName)
            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If

            If Not cn Is Nothing Then
                If Not cn.State = ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End If
            ' The caller receives Nothing after any failure.
            cn = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' This will create and open a Database connection.
    ''' </summary>
    ''' <param name="cn">a database connection</param>
    Public Sub OpenConnection(ByRef cn As OracleConnection)

        ' The name tells which overload failed.
        Dim strProcName As String = "OpenDBConnection_ORACLE"
        Dim strConnectString As String = ""

        Try

            If Not cn Is Nothing Then
                If Not cn.State = ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End If

        Catch
        Finally
            cn = Nothing
        End Try

        Try
            ' Each open starts clean, as in the SqlClient overload.
            m_intRtn = m_cintDefaultErrorVal

            If m_blnUserDefinedString Then
                Call Valid_UserDefinedString()
                strConnectString = m_strUserDefinedString
            Else
                strConnectString = BuildupConnectionString()
            End If

            ' Same check as the SqlClient overload: the code, not the string, decides whether
            ' to open.
            strConnectString.Trim()
            ' Open runs only while m_intRtn is still 0.
            If m_intRtn = m_cintDefaultErrorVal Then
                cn = New OracleConnection
                ' The string may come from any DBCnnOpt option, so a mismatched option reaches
                ' the provider and fails only at Open.
                cn.ConnectionString = strConnectString
                cn.Open()
            End If
        Catch ex As Exception
            Call ClassErrorHandle(ex, strProcName)
            If m_intRtn >= m_cintDefaultErrorVal Or m_intRtn < m_cintMaxErrorVal Then
                m_intRtn = -1
            End If

            If Not cn Is Nothing Then
                If Not cn.State = ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End If
            ' The caller receives Nothing after any failure.
            cn = Nothing
        End Try


    End Sub

#End Region

    ''' <summary>
    ''' A common error handler to handle all class m_enumError inside the class
    ''' as well as any other procedures defined in higher level that call this class.
    ''' </summary>
    ''' <param name="e">any Exception object from runtime system</param>
    ''' <param name="strProcName">the name fo procedure where the error occurs</param>
    Private Sub ClassErrorHandle(ByVal e As Exception, _
                                 ByVal strProcName As String)

        ' The log writer is created only when it is needed and is released in Finally.
        Dim objErrH As ErrorLogFile.ErrorLogFile = Nothing
        Dim strUsrMsg As String
        Dim strSysMsg As String
        ' For example, a failure in BuildupConnectionString produces "BuildupConnectionString
        ' in OpenDBConnection", which is used both as the log module name and as the first
        ' line of the message box.
        strUsrMsg = strProcName.Trim & " in " & m_cstrClassName
        strSysMsg = ""
        ' The Catch is empty, so a failure while logging or showing the message never escapes.
        ' The caller's own error handling therefore always continues after this call.
        Try

            ' The exception is stored before any logging is tried, so LastException is set
            ' even when writing the log fails.
            m_objException = e
            ' ErrorSource is always this class's name. The procedure name goes only into the
            ' log text and the message.
            m_strErrorSource = m_cstrClassName

            'writing to the log file
            If m_blnWriteLog Then
                ' The log is written only when WriteLog is True and a log path has been set.
                ' An empty path skips logging without raising an error.
                If Not m_strErrLogFile = "" Then
                    ' A new log writer is created for each error, pointed at the current log
                    ' path.
                    objErrH = New ErrorLogFile.ErrorLogFile(m_strErrLogFile)
                    With objErrH
                        ' The procedure-and-class text is used as the module name in the log.
                        .ErrModuleName = strUsrMsg
                        ' The full exception is passed so the log can record more than the
                        ' message text.
                        .ExceptionObject = e
                        .WriteToErrorLog()
                    End With
                End If
            End If

            'showing message
            If m_blnShowMSG Then
                ' The message box blocks until the user clicks OK, so ShowMSG should stay
                ' False in code that runs without a user interface.
                strSysMsg = strUsrMsg & ControlChars.NewLine & _
                            e.Message
                ' The message box title is fixed, and the body is the procedure line followed
                ' by the exception message.
                MessageBox.Show(strSysMsg, _
                                "Critical Error", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
            End If
        Catch
        Finally
            ' The writer is released whether or not logging succeeded.
            objErrH = Nothing
        End Try

    End Sub

End Class
