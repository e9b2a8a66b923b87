Imports System.Globalization
Public Class FormulaEvaluate
    '///--------------------------------------------------  BEGIN OF HEADER -----------------------------------------------------------
    '///--- CLASS NAME         : FormulaEvaluate
    '///--- DESCRIPTION        : Evaluate the arithmetic formula of a report cell, e.g. "3*12.50"
    '///---                      (numbers, + - * /, parentheses, unary minus) to a Double
    '///--------------------------------------------------  END OF HEADER-------------------------------------------------------------
    Private Const cstrClassName As String = "FormulaEvaluate"

    Private m_FormulaExpression As String = ""
    Private m_Result As Double = 0
    Private m_ExObj As System.Exception = Nothing
    Private m_blnShowErrOnScreen As Boolean = False
    Private m_ErrLogFile As String = ""

    Public Sub New(ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.ShowErrorOnScreen = ShowErrorOnScreen
        Me.ErrorLogFile = ErrorLogFile
    End Sub

    Public Sub New(ByVal FormulaExpression As String, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New(ShowErrorOnScreen, ErrorLogFile)
        Me.FormulaExpression = FormulaExpression
    End Sub

    ''' <summary>
    ''' Setting the expression clears ErrorException and evaluates it at once, so a caller can
    ''' test ErrorException right after the assignment.
    ''' </summary>
    Public Property FormulaExpression() As String
        Get
            Return m_FormulaExpression
        End Get
        Set(ByVal Value As String)
            Dim objValue As Object
            m_ExObj = Nothing
            m_FormulaExpression = If(Value, "").Trim
            Try
                ' DataTable.Compute reads numbers with "." only, so the culture's decimal
                ' separator is turned into "." first.
                Dim strSep As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
                Dim strExpr As String = m_FormulaExpression
                If strSep <> "." Then strExpr = strExpr.Replace(strSep, ".")
                If strExpr = "" Then Throw New ArgumentException("The formula expression is empty.")
                objValue = New DataTable().Compute(strExpr, Nothing)
                m_Result = Convert.ToDouble(objValue, CultureInfo.InvariantCulture)
                If Double.IsNaN(m_Result) OrElse Double.IsInfinity(m_Result) Then
                    Throw New ArithmeticException("The formula """ & m_FormulaExpression & """ has no finite value.")
                End If
            Catch ex As System.Exception
                m_Result = 0
                ClassErrorHandle(ex, "FormulaExpression")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns the value of the current expression; 0 when it is empty or invalid. Never throws.
    ''' </summary>
    Public Function Evaluate(ByVal Variables As IDictionary) As Double
        Return m_Result
    End Function

    Public ReadOnly Property ErrorException() As System.Exception
        Get
            Return m_ExObj
        End Get
    End Property

    Public WriteOnly Property ShowErrorOnScreen() As Boolean
        Set(ByVal Value As Boolean)
            m_blnShowErrOnScreen = Value
        End Set
    End Property

    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal Value As String)
            m_ErrLogFile = If(Value, "").Trim
        End Set
    End Property

    Private Sub ClassErrorHandle(ByVal ex As System.Exception, ByVal strProcName As String)
        Dim objErrLogFile As ErrorLogFile.ErrorLogFile = Nothing
        Dim strErrSource As String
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
                System.Windows.Forms.MessageBox.Show(strErrSource & vbNewLine & ex.Message, "Critical Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End If
        Catch ex2 As System.Exception
            '///Do not do anything
        Finally
            objErrLogFile = Nothing
        End Try
    End Sub
End Class
