' Runs one SQL statement through the DataLayer library and returns the rows in a DataSet passed by
' reference. GetSQLDataSet maps a connection-type name to a DBCnnOpt value, sets up a new
' DataLayer with the connection string and the error settings held here, and disposes it when
' done. Failures are stored in a field that ErrorException returns. Through ClassErrorHandle they
' are also written to the log file and shown on screen when those are enabled.
Option Strict On
Imports System
Imports ConnectionConstant.ConnectionConstant

Imports DataLayer
Imports ErrorLogFile
Public Class ReportSQL
    '///--------------------------------------------------  BEGIN OF HEADER -----------------------------------------------------------
    '///--- CLASS NAME         : ReportSQL
    '///--- DESCRIPTION        : Retrieve Report SQL DataSet
    '///--- CREATED DATE       : 17 Oct 2004
    '///--------------------------------------------------  END OF HEADER-------------------------------------------------------------
    Private Const cstrClassName As String = "ReportSQL"

    Private m_CurrentReportID As String
    Private m_ExObj As System.Exception = Nothing
    Private m_blnShowErrOnScreen As Boolean
    Private m_ErrLogFile As String
    ''' <summary>
    ''' Stores ex as the current error, writes it to the log file when one is set, and shows it in a
    ''' message box when on-screen display is on; any failure while reporting is swallowed, so this
    ''' never throws.
    ''' </summary>
    Private Sub ClassErrorHandle(ByVal ex As System.Exception, ByVal strProcName As String)
        Dim objErrLogFile As ErrorLogFile.ErrorLogFile = Nothing
        Dim strErrSource As String
        Dim strDisplayMsg As String = ""
        strErrSource = strProcName.Trim & " in " & cstrClassName
        Try
            m_ExObj = ex
            If m_ErrLogFile <> "" Then
                objErrLogFile = New ErrorLogFile.ErrorLogFile(m_ErrLogFile)
                With objErrLogFile
                    .ErrModuleName = strErrSource
                    .ExceptionObject = ex
                    .WriteToErrorLog()
                End With
            End If
            If m_blnShowErrOnScreen Then
                strDisplayMsg = strErrSource & vbNewLine & ex.Message
                System.Windows.Forms.MessageBox.Show(strDisplayMsg, "Critical Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End If

        Catch ex2 As System.Exception
            '///Do not do anything
        Finally
            '///do final checking of local reference

            objErrLogFile = Nothing
        End Try
    End Sub
    Private Sub InitialPropertyValue()
        '///Default value assigned to myself
        m_CurrentReportID = ""
        m_blnShowErrOnScreen = False
        m_ErrLogFile = ""
        m_ExObj = Nothing
    End Sub
    Private Function CheckSQLContent(ByVal strSQL As String) As String
        Try

            '///dummy function!
        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "CheckSQLContent")
        End Try

    End Function
    ''' <summary>
    ''' Matches the trimmed, lower-cased name, so " SqlClient " gives MS_SQL_CLIENT and both "dsn"
    ''' and "odbc" give ODBC. Any other name falls out of the Select and the function returns the
    ''' enum's default (zero) value. A Nothing name gives the same result after its exception is
    ''' logged.
    ''' </summary>
    Private Function DetermineDBConnectionType(ByVal strDBType As String) As DBCnnOpt

        Try
            Select Case strDBType.Trim.ToLower
                Case "dsn", "odbc" : Return DBCnnOpt.ODBC
                Case "oledb" : Return DBCnnOpt.OLEDB
                Case "sqlclient" : Return DBCnnOpt.MS_SQL_CLIENT
                Case "oracleclient" : Return DBCnnOpt.ORACLE_CLIENT
            End Select

        Catch ex As System.Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "DetermineDBConnectionType")
        End Try

    End Function
    '// Defect #1837, add parameter strDBSection
    Public Sub GetSQLDataSet(ByVal strDBSection As String, ByVal strDBType As String, ByVal strConnect As String, ByVal strSQL As String, ByRef dsResult As System.Data.DataSet)
        Dim tmpDataLayer As New DataLayer.DataLayer
        Dim enumDB As DBCnnOpt
        Dim lngRecEff As Integer
        Try
            ' Cleared for each call, so an earlier call's failure is not reported for this one.
            m_ExObj = Nothing

            enumDB = DetermineDBConnectionType(strDBType)
            With tmpDataLayer
                .ConnectDBOpt = enumDB
                .UserDefinedConnectString = strConnect
                ' DataLayer receives the same log file and on-screen flag for its own reporting.
                .ErrLogFile = m_ErrLogFile
                .ShowMSG = m_blnShowErrOnScreen
                .ClearDataTableIfExists = True
                .ConnectionTimeOut = 120
                '// Defect #1837
                .ExecSQL(strSQL, lngRecEff, True, dsResult, strDBSection)


                ' A DataLayer failure is recorded before it is thrown, so the catch below skips
                ' ClassErrorHandle for it and only clears the result.
                If Not .LastException Is Nothing Then
                    m_ExObj = .LastException
                    Throw .LastException
                End If

            End With

        Catch ex As System.Exception
            ' Once m_ExObj is set it stays set for the rest of this call, so only the first
            ' exception is logged or shown and later ones are ignored.
            If m_ExObj Is Nothing Then ClassErrorHandle(ex, "GetSQLDataSet")
            Try
                ' dsResult is ByRef, so after any failure the caller's variable is Nothing.
                If Not dsResult Is Nothing Then dsResult.Clear() : dsResult.Dispose() : dsResult = Nothing
            Catch ex2 As System.Exception
                '//do nothing
            End Try

        Finally
            If Not tmpDataLayer Is Nothing Then
                tmpDataLayer.Dispose()
                tmpDataLayer = Nothing
            End If

        End Try
    End Sub
#Region "Properties"
    Public ReadOnly Property ErrorException() As System.Exception
        Get
            ErrorException = m_ExObj
        End Get
    End Property
    Public WriteOnly Property CurrentReportID() As String
        Set(ByVal Value As String)
            ' Blank or whitespace-only values are ignored, and the previous ID is kept.
            If Value.Trim <> "" Then
                m_CurrentReportID = Value.Trim
            End If
        End Set
    End Property
    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal Value As String)
            m_ErrLogFile = Value.Trim
        End Set
    End Property
    Public WriteOnly Property ShowErrorOnScreen() As Boolean
        Set(ByVal Value As Boolean)
            m_blnShowErrOnScreen = Value
        End Set
    End Property
#End Region

#Region "Methods"
    Public Sub New()
        MyBase.New()
        InitialPropertyValue()
    End Sub
    ''' <summary>
    ''' ErrorLogFile must not be Nothing, because Trim is called on it; an empty string turns off
    ''' file logging.
    ''' </summary>
    Public Sub New(ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New()
        m_blnShowErrOnScreen = ShowErrorOnScreen
        m_ErrLogFile = ErrorLogFile.Trim

    End Sub
    Public Sub New(ByVal CurrentReportID As String, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New()
        m_blnShowErrOnScreen = ShowErrorOnScreen
        m_ErrLogFile = ErrorLogFile.Trim
        If CurrentReportID.Trim <> "" Then
            m_CurrentReportID = CurrentReportID.Trim
        End If
    End Sub
#End Region

End Class
