' Appends error entries to a text log file and reports failure through a status code instead of
' raising exceptions. Callers set the file name, module name and message, then call
' WriteToErrorLog. The message can be set directly or taken from an exception.
Option Strict On
Option Explicit On 

Imports System.IO

Public Class ErrorLogFile

    'internal variables
    Private m_strLogFileName As String
    Private m_LastErrCode As Integer
    Private m_ex As System.Exception
    Private m_ErrModule As String
    Private m_ErrMessage As String

    '1-Constructors
    Public Sub New()
        InitialVar()
    End Sub
    Public Sub New(ByVal strLogFileName As String)
        InitialVar()
        m_strLogFileName = strLogFileName.Trim
    End Sub
    '2-properties
    Public ReadOnly Property LastError() As Integer
        Get
            Return m_LastErrCode
        End Get
    End Property

    Public WriteOnly Property LogFileName() As String
        Set(ByVal Value As String)
            m_strLogFileName = Value.Trim
        End Set
    End Property

    Public WriteOnly Property ErrModuleName() As String
        Set(ByVal Value As String)
            m_ErrModule = Value
        End Set
    End Property

    Public WriteOnly Property ErrMessage() As String
        Set(ByVal Value As String)
            m_ErrMessage = Value
        End Set
    End Property

    Public WriteOnly Property ExceptionObject() As System.Exception
        Set(ByVal Value As System.Exception)
            m_ex = Value
            ' Only the exception's text is kept, and it replaces any message set earlier through
            ' ErrMessage.
            m_ErrMessage = m_ex.ToString
            m_ex = Nothing
        End Set
    End Property

    '3-public & shared functions & subroutines
    Public Sub WriteToErrorLog()
        Dim sw As StreamWriter = Nothing
        Try
            ' LastError tells of this write only.
            m_LastErrCode = 0
            ' An empty or blank name falls to the Else branch, so the write fails and LastError
            ' becomes -1.
            If Not m_strLogFileName.Trim = "" Then          'open the file
                ' Passing True appends to the file and creates it if absent; the text uses the
                ' system's default code page.
                sw = New StreamWriter(m_strLogFileName, True, System.Text.Encoding.Default)
                sw.AutoFlush = True

                sw.WriteLine("Error occurs in " & m_ErrModule _
                    & " on " & Date.Now.ToString)
                sw.WriteLine("Error Description :- " & vbCrLf & m_ErrMessage)
                ' A line of 80 dashes separates consecutive entries.
                sw.WriteLine("".PadLeft(80, "-"c))
            Else
                Throw New System.Exception("no any log file is specified !")
            End If
        Catch ex As System.Exception
            ' Open and write errors are swallowed here, so callers must check LastError.
            m_LastErrCode = -1
        Finally
            ' The writer stays Nothing when no name was given or the open failed, so there is
            ' nothing to close.
            If Not sw Is Nothing Then
                sw.Close()
            End If
        End Try
    End Sub

    '4-Private functions & subroutines
    Private Sub InitialVar()
        ' Starting from empty strings lets a logger built without a name fail with -1 instead of
        ' meeting a Nothing name.
        m_strLogFileName = ""
        m_LastErrCode = 0
        m_ex = Nothing
        m_ErrModule = ""
        m_ErrMessage = ""
    End Sub

End Class
