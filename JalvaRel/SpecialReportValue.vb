Imports System.Data
Imports System.Data.OracleClient
Imports SolvoRio
Imports ErrorLogFile.ErrorLogFile

''' <summary>
''' Expands report template strings. Each "[%section.field{pattern}%]" marker is replaced by a
''' formatted value from query results, and each "(%name{pattern}%)" marker by an environment value
''' such as the page number or the date. A data marker can also be turned into an image from a
''' byte-array column. Callers set the data sources and context through the write-only properties,
''' call a Determine* method or GetImageContent, and read the result from the return value or the
''' output properties.
''' </summary>
Public Class SpecialReportValue
    Private Const cstrClassName As String = "SpecialReportValue"
    'Failure Checking
    Private m_blnShowErrOnScreen As Boolean
    Private m_ErrLogFile As String
    ''' <summary>
    ''' Holds the first exception this instance meets. Every Catch calls ClassErrorHandle only while
    ''' this is Nothing, so later failures are neither logged nor shown. Nothing in the class clears
    ''' it after construction, and ErrorException returns it.
    ''' </summary>
    Private m_ExObj As Exception

    Private m_XMLList As CList
    ''' <summary>
    ''' Table 0 supplies the "mainsql" section row by row. Other tables in the same DataSet, named
    ''' after a section, supply the remaining sections from their first row when no database search
    ''' is requested.
    ''' </summary>
    Private m_MainDataSet As DataSet
    ''' <summary>
    ''' Row of table 0 read for "mainsql" markers. It starts at -1, and the readers only check it
    ''' against the row count. It must therefore be set to a valid row through MainDataSetCurrentRow
    ''' before any "mainsql" lookup, or Rows(-1) throws into the Catch.
    ''' </summary>
    Private m_CurrentMainSQLRow As Integer

    Private m_ReportName As String
    Private m_ReportID As String
    ''' <summary>
    ''' Page number shown by the "(%pageno%)" marker.
    ''' </summary>
    Private m_Pages As Integer

    'Parameters
    Private Const cstrRptVarBeginSymbol As String = "[%"
    ''' <summary>
    ''' Data markers enclose "section.field{pattern}". The parsers step past the end marker using
    ''' the begin marker's length, which works because both markers are two characters long.
    ''' </summary>
    Private Const cstrRptVarEndSymbol As String = "%]"
    ''' <summary>
    ''' Environment markers enclose "name{pattern}". They are only resolved once no data marker pair
    ''' remains in the string.
    ''' </summary>
    Private Const cstrRptConstBeginSymbol As String = "(%"
    Private Const cstrRptConstEndSymbol As String = "%)"
    ''' <summary>
    ''' Braces inside a marker separate the name from the format pattern passed to ToString or to
    ''' the fill-pattern helper.
    ''' </summary>
    Private Const cstrPatternBeginSymbol As String = "{"
    Private Const cstrPatternEndSymbol As String = "}"
    ''' <summary>
    ''' Only the first dot splits a data name, so "orders.a.b" gives section "orders" and field
    ''' "a.b".
    ''' </summary>
    Private Const cstrDotSymbol As String = "."
    ''' <summary>
    ''' Root key of every XML search path in GetSQLInfo. InitialPropertyValue does not set it, so it
    ''' stays Nothing until CurrentReportKey is assigned.
    ''' </summary>
    Private m_CurrRptKey As String
    ''' <summary>
    ''' Template used when a Determine* method receives Nothing or GetImageContent receives an empty
    ''' string.
    ''' </summary>
    Private m_InString As String
    ''' <summary>
    ''' This field and the two below are written at the end of every Determine* call and read back
    ''' through OutputString, SQLFieldName and OutputFormatPattern.
    ''' </summary>
    Private m_OutputString As String
    Private m_FieldName As String
    Private m_FormatPattern As String

    Private m_OutputImage As System.Drawing.Image
    Private m_CurrentCell As TRPTCellStruct
    ''' <summary>
    ''' True runs the query of each non-"mainsql" section against the database on every lookup.
    ''' False reads the section from a table of the same name already in the main DataSet.
    ''' </summary>
    Private m_NeedToSearchDB As Boolean

    ''' <summary>
    ''' Value shown by the "(%linecounter%)" marker.
    ''' </summary>
    Private m_LineCounter As Integer

    ''' <summary>
    ''' Records the exception, writes it to the error log when a log path is set, and optionally
    ''' shows a message box. The empty Catch swallows any failure while reporting, so error handling
    ''' never throws back into the caller's Catch block.
    ''' </summary>
    Private Sub ClassErrorHandle( _
                    ByVal ex As Exception, _
                    ByVal strProcName As String)

        '---Declaration
        Dim objError As Global.ErrorLogFile.ErrorLogFile = Nothing
        Dim strModuleName As String = strProcName.Trim & " in SpecialReportValue"
        Dim strErrDescription As String = ""


        Try
            m_ExObj = ex

            ' An empty path means no logging; only the message box, if enabled, reports the error.
            If m_ErrLogFile = "" Then
                objError = Nothing
            Else
                objError = New Global.ErrorLogFile.ErrorLogFile(m_ErrLogFile)
            End If

            If objError Is Nothing = False Then
                With objError
                    .ErrModuleName = strModuleName
                    .ExceptionObject = ex
                    .WriteToErrorLog()
                End With
            End If

            If m_blnShowErrOnScreen = True Then
                strErrDescription = strModuleName + vbCrLf + ex.Message
                MessageBox.Show(strErrDescription, "Critical Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If


        Catch
        Finally
            If objError Is Nothing = False Then objError = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Looks up the connection type, connection string and SQL text of one section in the XML list.
    ''' It builds a search path of report key, "database_connection", section name and
    ''' "connection_type", then reuses the last node for "connection_string" and "sql_statement".
    ''' Each output stays "" when its node is not found, so callers get empty strings rather than
    ''' Nothing.
    ''' </summary>
    Private Sub GetSQLInfo( _
            ByVal strSQLSection As String, _
            ByRef strConnect As String, _
            ByRef strSQL As String, _
            ByRef strConnectDBType As String)

        '---Declaration
        Dim searchList As CSearchList = New CSearchList
        Dim searchNode As CSearchNode = Nothing

        Dim objListNode As CListNode = Nothing

        Try
            ' The outputs are cleared first so that a failed or partial search leaves empty
            ' strings behind.
            strConnect = ""
            strSQL = ""
            strConnectDBType = ""

            With searchList
                ' The four InsertAtBack calls must stay in this order, because the list is used as
                ' a path: the report key comes first and the leaf name last.
                searchNode = .InsertAtBack(m_CurrRptKey, _
                                        CListEnum.SearchByWhichItem.KeySearch, _
                                        CListEnum.SearchResultOption.Equal)


                If .ErrorException Is Nothing Then
                    searchNode = .InsertAtBack("database_connection", _
                            CListEnum.SearchByWhichItem.KeySearch, _
                            CListEnum.SearchResultOption.Equal)
                Else
                    m_ExObj = .ErrorException
                End If

                If .ErrorException Is Nothing Then
                    searchNode = .InsertAtBack(strSQLSection, _
                            CListEnum.SearchByWhichItem.KeySearch, _
                            CListEnum.SearchResultOption.Equal)

                Else
                    m_ExObj = .ErrorException
                End If


                If .ErrorException Is Nothing Then
                    searchNode = .InsertAtBack("connection_type", _
                        CListEnum.SearchByWhichItem.KeySearch, _
                        CListEnum.SearchResultOption.Equal)
                End If

                If .ErrorException Is Nothing Then
                    ' A Nothing node or an error on the list leaves strConnectDBType empty.
                    objListNode = m_XMLList.SearchNodeBySearchedList(searchList)
                    If m_XMLList.ErrorException Is Nothing Then
                        If objListNode Is Nothing = False Then
                            ' The type is trimmed and lowercased, so "Oracle " in the XML arrives
                            ' as "oracle".
                            strConnectDBType = CStr(objListNode.DataValue).Trim.ToLower
                        End If
                    End If
                Else
                    m_ExObj = .ErrorException
                End If

                ' Renaming the leaf node in place keeps the first three levels of the path, so the
                ' same list finds the sibling values under the same section.
                searchNode = .LastNode
                searchNode.SearchValue = "connection_string"
                objListNode = m_XMLList.SearchNodeBySearchedList(searchList)

                If m_XMLList.ErrorException Is Nothing Then
                    If objListNode Is Nothing = False Then
                        strConnect = CStr(objListNode.DataValue).Trim
                    End If
                End If

                searchNode = .LastNode
                searchNode.SearchValue = "sql_statement"
                objListNode = m_XMLList.SearchNodeBySearchedList(searchList)

                If m_XMLList.ErrorException Is Nothing Then
                    If objListNode Is Nothing = False Then
                        strSQL = CStr(objListNode.DataValue).Trim
                    End If
                Else
                    m_ExObj = m_XMLList.ErrorException
                End If

            End With


        Catch objException As Exception
            ' Errors already stored in m_ExObj from the search lists are not logged a second time.
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetSQLInfo")
        Finally

            ' Disposing in Finally releases the search list on every path, including the exception
            ' path.
            If searchList Is Nothing = False Then searchList.Dispose()
            searchList = Nothing
            searchNode = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Puts every field except the report key into its empty state. Each constructor calls it
    ''' through New().
    ''' </summary>
    Private Sub InitialPropertyValue()


        'Failure Checking
        m_blnShowErrOnScreen = False
        m_ErrLogFile = ""
        m_ExObj = Nothing
        m_XMLList = Nothing
        m_MainDataSet = Nothing
        m_CurrentMainSQLRow = -1

        'Parameters
        m_OutputString = ""
        m_InString = ""
        m_OutputImage = Nothing
        m_ReportID = ""
        m_ReportName = ""
        m_Pages = 0

        m_CurrentCell = Nothing

        m_FieldName = ""
        m_FormatPattern = ""
        m_NeedToSearchDB = False
        m_LineCounter = 0

    End Sub


    ''' <summary>
    ''' Splits marker content into a name and a format pattern at the first "{" and the first "}".
    ''' For "qty{#,##0}", Begin is 3 and End is 9, giving the name "qty" and the pattern "#,##0"
    ''' (length 9 - 4 = 5). Without a valid brace pair, the whole input becomes the name and the
    ''' pattern is "".
    ''' </summary>
    Private Sub GetVariableAndPattern( _
                ByVal strVar As String, _
                ByRef strVariable As String, _
                ByRef strPattern As String)

        '---Declaration
        Dim BeginCurlyBracketPos As Integer = -1
        Dim EndCurlyBracketPos As Integer = -1
        Dim nLengthOfBeginSymbol As Integer = cstrPatternBeginSymbol.Length

        Try

            BeginCurlyBracketPos = strVar.IndexOf(cstrPatternBeginSymbol)
            EndCurlyBracketPos = strVar.IndexOf(cstrPatternEndSymbol)

            Dim strFieldValue As String = ""
            Dim strField As String = ""

            strVariable = ""
            strPattern = ""

            'Determine whether got the "{" and "}"
            If BeginCurlyBracketPos >= 0 And _
                    EndCurlyBracketPos >= 0 And _
                    EndCurlyBracketPos > BeginCurlyBracketPos Then



                'BeginCurlyBracketPos - 1 - 0 = BeginCurlyBracketPos - 1
                If BeginCurlyBracketPos > 0 Then _
                        strVariable = strVar.Substring(0, _
                                BeginCurlyBracketPos)

                'EndCurlyBracketPos - 1 - BeginCurlyBracketPos
                If EndCurlyBracketPos - (BeginCurlyBracketPos + 1) > 0 Then
                    ' Empty braces such as "qty{}" leave the pattern "". A name that starts with
                    ' "{" leaves the variable "".
                    strPattern = strVar.Substring( _
                            BeginCurlyBracketPos + nLengthOfBeginSymbol, _
                            EndCurlyBracketPos - (BeginCurlyBracketPos + nLengthOfBeginSymbol))
                End If
            Else
                ' This branch is also reached when "}" comes before "{", so the braces then stay
                ' part of the name.
                strVariable = strVar

            End If

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetVariableAndPattern")

        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Matches case-insensitively and trims the requested field but not the column name, so "Qty "
    ''' finds column "qty". Returns False for a table without columns or when the check itself
    ''' throws.
    ''' </summary>
    Private Function CheckColumnNameExist( _
            ByVal dtObj As DataTable, _
            ByVal strField As String) As Boolean

        '---Declaration
        Dim blnFound As Boolean = False

        Try
            For Each dc As DataColumn In dtObj.Columns
                If dc.ColumnName.ToLower = strField.ToLower.Trim Then
                    blnFound = True
                    Exit For
                End If
            Next

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "CheckColumnNameExist")

        Finally

        End Try

        Return blnFound


    End Function


    ''' <summary>
    ''' Formats one cell according to its runtime type. Strings and chars go through the
    ''' fill-pattern helper, filling from the left, and Boolean ignores the pattern. Dates and the
    ''' listed numeric types use .NET format strings, so Decimal 1234.5 with "#,##0.00" gives
    ''' "1,234.50" under an en-US culture. An empty pattern gives the default ToString text. Every
    ''' caller filters out DBNull first.
    ''' </summary>
    Private Sub ConvertToRelevantDataType( _
                ByVal myRow As DataRow, _
                ByVal strField As String, _
                ByVal strPattern As String, _
                ByRef strRtn As String)

        '---Declaration
        Dim objFillPattern As StringFormatPattern.StringFillPattern = _
                                    New StringFormatPattern.StringFillPattern
        Try
            Select Case myRow.Item(strField).GetType.FullName
                Case "System.String", "System.Char"
                    strRtn = objFillPattern.FillStringPattern( _
                            myRow.Item(strField).ToString, _
                            strPattern, _
                            StringFormatPattern.StringFillPatternEnum.FillStringDirection.FromLeft)

                Case "System.Boolean"
                    strRtn = myRow.Item(strField).ToString
                Case "System.DateTime"
                    strRtn = Convert.ToDateTime(myRow.Item(strField)).ToString(strPattern)
                Case "System.Int32"

                    strRtn = Convert.ToInt32(myRow.Item(strField)).ToString(strPattern)

                Case "System.Int16"

                    strRtn = Convert.ToInt16(myRow.Item(strField)).ToString(strPattern)

                Case "System.Int64"

                    strRtn = Convert.ToInt64(myRow.Item(strField)).ToString(strPattern)

                Case "System.Single"

                    strRtn = Convert.ToSingle(myRow.Item(strField)).ToString(strPattern)

                Case "System.Double"

                    strRtn = Convert.ToDouble(myRow.Item(strField)).ToString(strPattern)

                Case "System.Decimal"

                    strRtn = Convert.ToDecimal(myRow.Item(strField)).ToString(strPattern)

                Case "System.UInt32"

                    strRtn = Convert.ToUInt32(myRow.Item(strField)).ToString(strPattern)

                Case "System.UInt16"

                    strRtn = Convert.ToUInt16(myRow.Item(strField)).ToString(strPattern)

                Case "System.UInt64"

                    strRtn = Convert.ToUInt64(myRow.Item(strField)).ToString(strPattern)


                ' Any other type, such as Byte or a byte array, is converted with plain ToString,
                ' and the pattern is ignored.
                Case Else
                    strRtn = myRow.Item(strField).ToString
            End Select

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "ConvertToRelevantDataType")

        Finally
            If objFillPattern Is Nothing = False Then objFillPattern = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same conversion as the name-based overload, with the column chosen by zero-based index, so
    ''' numeric field names reach their column by position.
    ''' </summary>
    Private Sub ConvertToRelevantDataType( _
                ByVal myRow As DataRow, _
                ByVal intField As Integer, _
                ByVal strPattern As String, _
                ByRef strRtn As String)

        '---Declaration
        Dim objFillPattern As StringFormatPattern.StringFillPattern = _
                        New StringFormatPattern.StringFillPattern
        Try
            Select Case myRow.Item(intField).GetType.FullName
                Case "System.String", "System.Char"
                    strRtn = objFillPattern.FillStringPattern( _
                            myRow.Item(intField).ToString, _
                            strPattern, _
                            StringFormatPattern.StringFillPatternEnum.FillStringDirection.FromLeft)

                Case "System.Boolean"
                    strRtn = myRow.Item(intField).ToString
                Case "System.DateTime"
                    strRtn = Convert.ToDateTime(myRow.Item(intField)).ToString(strPattern)

                Case "System.Int32"

                    strRtn = Convert.ToInt32(myRow.Item(intField)).ToString(strPattern)

                Case "System.Int16"

                    strRtn = Convert.ToInt16(myRow.Item(intField)).ToString(strPattern)

                Case "System.Int64"

                    strRtn = Convert.ToInt64(myRow.Item(intField)).ToString(strPattern)

                Case "System.Single"

                    strRtn = Convert.ToSingle(myRow.Item(intField)).ToString(strPattern)

                Case "System.Double"

                    strRtn = Convert.ToDouble(myRow.Item(intField)).ToString(strPattern)

                Case "System.Decimal"

                    strRtn = Convert.ToDecimal(myRow.Item(intField)).ToString(strPattern)

                Case "System.UInt32"

                    strRtn = Convert.ToUInt32(myRow.Item(intField)).ToString(strPattern)

                Case "System.UInt16"

                    strRtn = Convert.ToUInt16(myRow.Item(intField)).ToString(strPattern)

                Case "System.UInt64"

                    strRtn = Convert.ToUInt64(myRow.Item(intField)).ToString(strPattern)

                Case Else
                    strRtn = myRow.Item(intField).ToString

            End Select

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "ConvertToRelevantDataType - Field Integer Overloading")
        Finally
            If objFillPattern Is Nothing = False Then objFillPattern = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Reads an image from the current row of table 0. A non-numeric field is looked up by name,
    ''' and a numeric one by a zero-based column index that must be in range. DBNull, a missing
    ''' column or an out-of-range index leaves the result Nothing. The cell must hold a byte array
    ''' that Image.FromStream can decode.
    ''' </summary>
    Private Sub GetMainDataSetFieldContent( _
            ByVal strField As String, _
            ByVal strPattern As String, _
            ByRef imgRtn As System.Drawing.Image)

        '---Declaration
        Dim cntColumns As Integer


        Dim idx As Integer

        Try

            imgRtn = Nothing
            If Not m_MainDataSet Is Nothing Then

                cntColumns = m_MainDataSet.Tables(0).Columns.Count
                If m_CurrentMainSQLRow < m_MainDataSet.Tables(0).Rows.Count Then
                    With m_MainDataSet.Tables(0).Rows(m_CurrentMainSQLRow)
                        ' IsNumeric chooses between name and index, so a column literally named
                        ' "2" is reached as index 2, and a field like "1.5" is rounded by CInt to
                        ' index 2.
                        If IsNumeric(strField) = False Then
                            If CheckColumnNameExist(m_MainDataSet.Tables(0), strField) = True Then
                                If IsDBNull(.Item(strField)) = False Then

                                    Dim imgBuf As Byte() = CType(.Item(strField), Byte())
                                    ' The stream is left open, since GDI+ reads from it for the
                                    ' lifetime of the Image that Image.FromStream returns.
                                    Dim imgStream As System.IO.MemoryStream = New System.IO.MemoryStream(imgBuf)
                                    imgRtn = System.Drawing.Image.FromStream(imgStream)

                                End If
                            End If
                        Else
                            idx = CInt(strField)
                            If idx >= 0 And idx < cntColumns Then
                                If IsDBNull(.Item(idx)) = False Then
                                    Dim imgBuf As Byte() = CType(.Item(idx), Byte())
                                    Dim imgStream As System.IO.MemoryStream = New System.IO.MemoryStream(imgBuf)
                                    imgRtn = System.Drawing.Image.FromStream(imgStream)

                                End If
                            End If

                        End If
                    End With

                End If
            End If

        Catch objException As Exception
            ' The nested Try keeps a failure inside error reporting from escaping this method.
            Try
                If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetMainDataSetFieldContent - Image")
            Catch
            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Text counterpart of the image reader above, with the value produced by
    ''' ConvertToRelevantDataType. strRtn stays "" for DBNull, unknown column names or indexes
    ''' outside the column range.
    ''' </summary>
    Private Sub GetMainDataSetFieldContent( _
                ByVal strField As String, _
                ByVal strPattern As String, _
                ByRef strRtn As String)

        '---Declaration
        Dim cntColumns As Integer
        Dim idx As Integer

        Try

            strRtn = ""
            If Not m_MainDataSet Is Nothing Then

                cntColumns = m_MainDataSet.Tables(0).Columns.Count
                ' Only the upper bound is checked here; m_CurrentMainSQLRow explains the required
                ' lower bound.
                If m_CurrentMainSQLRow < m_MainDataSet.Tables(0).Rows.Count Then
                    With m_MainDataSet.Tables(0).Rows(m_CurrentMainSQLRow)
                        If IsNumeric(strField) = False Then
                            If CheckColumnNameExist(m_MainDataSet.Tables(0), strField) = True Then
                                If IsDBNull(.Item(strField)) = False Then
                                    ConvertToRelevantDataType(m_MainDataSet.Tables(0).Rows(m_CurrentMainSQLRow), _
                                            strField, _
                                            strPattern, _
                                            strRtn)
                                End If

                            End If

                        Else
                            idx = CInt(strField)
                            If idx >= 0 And idx < cntColumns Then
                                If IsDBNull(.Item(idx)) = False Then
                                    ConvertToRelevantDataType(m_MainDataSet.Tables(0).Rows(m_CurrentMainSQLRow), _
                                            idx, _
                                            strPattern, _
                                            strRtn)
                                End If
                            End If

                        End If
                    End With
                End If
            End If


        Catch objException As Exception
            Try
                If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetMainDataSetFieldContent")
            Catch
            End Try
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Reads a formatted text value from the first row of table 0 of a freshly queried DataSet. An
    ''' empty table or a Nothing DataSet gives "". Later rows are ignored, so a sub-query's value
    ''' has to be in row 0.
    ''' </summary>
    Private Sub GetDataSetFieldContent( _
            ByVal ds As DataSet, _
            ByVal strField As String, _
            ByVal strPattern As String, _
            ByRef strRtn As String)

        '---Declaration
        Dim cntColumns As Integer
        Dim idx As Integer

        Try
            strRtn = ""
            If Not ds Is Nothing Then

                cntColumns = ds.Tables(0).Columns.Count
                If ds.Tables(0).Rows.Count > 0 Then
                    With ds.Tables(0).Rows(0)
                        If IsNumeric(strField) = False Then
                            If CheckColumnNameExist(ds.Tables(0), strField) = True Then
                                If IsDBNull(.Item(strField)) = False Then
                                    ConvertToRelevantDataType(ds.Tables(0).Rows(0), _
                                            strField, _
                                            strPattern, _
                                            strRtn)
                                End If
                            End If
                        Else
                            idx = CInt(strField)
                            If idx >= 0 And idx < cntColumns Then
                                If IsDBNull(.Item(idx)) = False Then
                                    ConvertToRelevantDataType(ds.Tables(0).Rows(0), _
                                            idx, _
                                            strPattern, _
                                            strRtn)
                                End If
                            End If

                        End If
                    End With
                End If
            End If

        Catch objException As Exception
            Try
                If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetDataSetFieldContent")
            Catch
            End Try

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Image counterpart that reads the first row of the queried DataSet. It returns Nothing for a
    ''' Nothing DataSet, an empty result, DBNull or an unknown column.
    ''' </summary>
    Private Sub GetDataSetFieldContent( _
            ByVal ds As DataSet, _
            ByVal strField As String, _
            ByVal strPattern As String, _
            ByRef imgRtn As System.Drawing.Image)

        '---Declaration
        Dim cntColumns As Integer
        Dim idx As Integer

        Try
            imgRtn = Nothing
            If Not ds Is Nothing Then

                cntColumns = ds.Tables(0).Columns.Count
                If ds.Tables(0).Rows.Count > 0 Then
                    With ds.Tables(0).Rows(0)
                        If IsNumeric(strField) = False Then
                            If CheckColumnNameExist(ds.Tables(0), strField) = True Then
                                If IsDBNull(.Item(strField)) = False Then
                                    Dim imgBuf As Byte() = CType(.Item(strField), Byte())
                                    Dim imgStream As System.IO.MemoryStream = New System.IO.MemoryStream(imgBuf)
                                    imgRtn = System.Drawing.Image.FromStream(imgStream)

                                End If
                            End If

                        Else
                            idx = CInt(strField)
                            If idx >= 0 And idx < cntColumns Then
                                If IsDBNull(.Item(idx)) = False Then
                                    Dim imgBuf As Byte() = CType(.Item(idx), Byte())
                                    Dim imgStream As System.IO.MemoryStream = New System.IO.MemoryStream(imgBuf)
                                    imgRtn = System.Drawing.Image.FromStream(imgStream)
                                End If
                            End If

                        End If
                    End With
                End If
            End If

        Catch objException As Exception
            Try
                If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetDataSetFieldContent - Image")

            Catch
            End Try
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Used when database search is off. It looks for a table in the main DataSet whose name equals
    ''' the section name and reads the field from its first row. A missing table or a table with no
    ''' rows yields "".
    ''' </summary>
    Private Sub GetSubSQLValueFromDataSet( _
                ByVal strSQLSect As String, _
                ByVal strField As String, _
                ByVal strPattern As String, _
                ByRef strRtn As String)

        '---Declaration
        Dim cntColumns As Integer

        Try
            strRtn = ""
            If m_MainDataSet Is Nothing = False Then

                If m_MainDataSet.Tables.Contains(strSQLSect) = True Then

                    cntColumns = m_MainDataSet.Tables(strSQLSect).Columns.Count
                    If m_MainDataSet.Tables(strSQLSect).Rows.Count > 0 Then

                        With m_MainDataSet.Tables(strSQLSect).Rows(0)
                            If IsNumeric(strField) = False Then
                                If CheckColumnNameExist(m_MainDataSet.Tables(strSQLSect), strField) = True Then
                                    If IsDBNull(.Item(strField)) = False Then
                                        ConvertToRelevantDataType(m_MainDataSet.Tables(strSQLSect).Rows(0), _
                                                strField, _
                                                strPattern, _
                                                strRtn)
                                    End If
                                End If
                            Else
                                Dim idx As Integer = CInt(strField)
                                If idx >= 0 And idx < cntColumns Then
                                    If IsDBNull(.Item(idx)) = False Then
                                        ConvertToRelevantDataType(m_MainDataSet.Tables(strSQLSect).Rows(0), _
                                                idx, _
                                                strPattern, _
                                                strRtn)
                                    End If
                                End If
                            End If
                        End With

                    End If
                End If
            End If

        Catch objException As Exception
            Try
                If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetSubSQLValueFromDataSet")
            Catch
            End Try
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Image version of the lookup above: same table choice and first row, with the byte-array cell
    ''' decoded by Image.FromStream.
    ''' </summary>
    Private Sub GetSubSQLValueFromDataSet( _
            ByVal strSQLSect As String, _
            ByVal strField As String, _
            ByVal strPattern As String, _
            ByRef imgRtn As System.Drawing.Image)

        '---Declaration
        Dim cntColumns As Integer

        Try
            imgRtn = Nothing
            If m_MainDataSet Is Nothing = False Then

                If m_MainDataSet.Tables.Contains(strSQLSect) = True Then

                    cntColumns = m_MainDataSet.Tables(strSQLSect).Columns.Count
                    If m_MainDataSet.Tables(strSQLSect).Rows.Count > 0 Then

                        With m_MainDataSet.Tables(strSQLSect).Rows(0)
                            If IsNumeric(strField) = False Then
                                If CheckColumnNameExist(m_MainDataSet.Tables(strSQLSect), strField) = True Then
                                    If IsDBNull(.Item(strField)) = False Then

                                        Dim imgBuf As Byte() = CType(.Item(strField), Byte())
                                        Dim imgStream As System.IO.MemoryStream = New System.IO.MemoryStream(imgBuf)
                                        imgRtn = System.Drawing.Image.FromStream(imgStream)

                                    End If
                                End If

                            Else
                                Dim idx As Integer = CInt(strField)
                                If idx >= 0 And idx < cntColumns Then
                                    If IsDBNull(.Item(idx)) = False Then
                                        Dim imgBuf As Byte() = CType(.Item(idx), Byte())
                                        Dim imgStream As System.IO.MemoryStream = New System.IO.MemoryStream(imgBuf)
                                        imgRtn = System.Drawing.Image.FromStream(imgStream)

                                    End If
                                End If
                            End If
                        End With

                    End If
                End If
            End If

        Catch objException As Exception
            Try
                If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetSubSQLValueFromDataSet - Image")
            Catch
            End Try
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Runs a section's query live. It fetches the connection details and SQL from the XML list,
    ''' then expands any markers inside the SQL with DetermineOutputValueLoop, applying ParseSQL to
    ''' each substituted value. It executes the SQL through ReportSQL and reads the field from row 0
    ''' of the result.
    ''' </summary>
    Private Sub GetSubSQLDataSetValue( _
            ByVal strSQLSect As String, _
            ByVal strField As String, _
            ByVal strPattern As String, _
            ByRef strRtn As String)

        '---Declaration
        Dim sqlDataSet As DataSet = Nothing

        Dim strSQL As String = ""

        Dim strConnect As String = ""
        Dim strConnectDBType As String = ""
        Dim objRptSQL As ReportSQL = Nothing

        Try
            strRtn = ""
            GetSQLInfo(strSQLSect, _
                             strConnect, _
                             strSQL, _
                             strConnectDBType)
            objRptSQL = New ReportSQL(m_CurrRptKey, _
                        m_blnShowErrOnScreen, _
                        m_ErrLogFile)
            With objRptSQL
                ' This nested expansion also overwrites m_OutputString, m_FieldName and
                ' m_FormatPattern. The outer Determine* call rewrites them when it finishes, so
                ' callers still see the outer result.
                strSQL = DetermineOutputValueLoop(strSQL, True)

                .GetSQLDataSet(strSQLSect, strConnectDBType, strConnect, strSQL, sqlDataSet)

                ' The error is stored before it is rethrown, so the Catch below finds m_ExObj set
                ' and does not log it twice.
                If .ErrorException Is Nothing = False Then
                    m_ExObj = .ErrorException
                    Throw .ErrorException
                End If
                If sqlDataSet Is Nothing = False Then
                    GetDataSetFieldContent(sqlDataSet, _
                            strField, _
                            strPattern, _
                            strRtn)
                Else
                    strRtn = ""
                End If

            End With


        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetSubSQLDataSetValue")

        Finally
            Try
                If objRptSQL Is Nothing = False Then
                    objRptSQL = Nothing
                End If
                ' The result DataSet is created for this lookup alone and is disposed here once
                ' its value has been copied into strRtn.
                If sqlDataSet Is Nothing = False Then
                    sqlDataSet.Dispose()
                    sqlDataSet = Nothing
                End If


            Catch

            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Image version of the live query path. Unlike the text version, it does not reset imgRtn
    ''' itself; ToGetSQLValue has already set it to Nothing.
    ''' </summary>
    Private Sub GetSubSQLDataSetValue( _
            ByVal strSQLSect As String, _
            ByVal strField As String, _
            ByVal strPattern As String, _
            ByRef imgRtn As System.Drawing.Image)

        '---Declaration
        Dim sqlDataSet As DataSet = Nothing

        Dim strSQL As String = ""

        Dim strConnect As String = ""
        Dim strConnectDBType As String = ""
        Dim objRptSQL As ReportSQL = Nothing

        Try
            GetSQLInfo(strSQLSect, _
                             strConnect, _
                             strSQL, _
                             strConnectDBType)
            objRptSQL = New ReportSQL(m_CurrRptKey, _
                        m_blnShowErrOnScreen, _
                        m_ErrLogFile)
            With objRptSQL

                'Nested SQL conditions
                strSQL = DetermineOutputValueLoop(strSQL, True)

                .GetSQLDataSet(strSQLSect, strConnectDBType, strConnect, strSQL, sqlDataSet)
                If .ErrorException Is Nothing = False Then
                    m_ExObj = .ErrorException
                    Throw .ErrorException
                End If

                ' A Nothing DataSet is handled inside GetDataSetFieldContent, which then returns
                ' Nothing.
                GetDataSetFieldContent(sqlDataSet, _
                        strField, _
                        strPattern, _
                        imgRtn)

            End With


        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetSubSQLDataSetValue - Image")

        Finally
            Try
                If objRptSQL Is Nothing = False Then
                    objRptSQL = Nothing
                End If
                If sqlDataSet Is Nothing = False Then
                    sqlDataSet.Dispose()
                    sqlDataSet = Nothing
                End If


            Catch

            End Try

        End Try

    End Sub


    ''' <summary>
    ''' Routes a section lookup. Only the exact lowercase name "mainsql" reads the current main row.
    ''' Any other name, "MainSQL" included, is treated as a sub-query section and goes to the live
    ''' query or the preloaded table, depending on NeedGetDBValue.
    ''' </summary>
    Private Sub ToGetSQLValue( _
            ByVal strSQLSect As String, _
            ByVal strField As String, _
            ByVal strPattern As String, _
            ByRef strRtn As String)
        Try
            strRtn = ""
            Select Case strSQLSect
                Case "mainsql"
                    GetMainDataSetFieldContent(strField, strPattern, strRtn)

                Case Else
                    If m_NeedToSearchDB = True Then
                        GetSubSQLDataSetValue(strSQLSect, strField, strPattern, strRtn)
                    Else
                        GetSubSQLValueFromDataSet(strSQLSect, strField, strPattern, strRtn)
                    End If

            End Select

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "ToGetSQLValue")

        Finally

        End Try


    End Sub


    ''' <summary>
    ''' Image routing with the same section rules as the text overload.
    ''' </summary>
    Private Sub ToGetSQLValue( _
            ByVal strSQLSect As String, _
            ByVal strField As String, _
            ByVal strPattern As String, _
            ByRef imgRtn As System.Drawing.Image)
        Try

            imgRtn = Nothing
            Select Case strSQLSect
                Case "mainsql"
                    GetMainDataSetFieldContent(strField, strPattern, imgRtn)

                Case Else
                    If m_NeedToSearchDB = True Then
                        GetSubSQLDataSetValue(strSQLSect, strField, strPattern, imgRtn)
                    Else
                        GetSubSQLValueFromDataSet(strSQLSect, strField, strPattern, imgRtn)
                    End If

            End Select

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "ToGetSQLValue")

        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Splits "section.field" at the first dot and fetches an image. Without a dot, or with the dot
    ''' at position 0, it returns Nothing.
    ''' </summary>
    Private Function GetSQLImageValue(ByVal strVar As String, ByVal strPattern As String) As System.Drawing.Image
        '---Declaration
        Dim intDotPos As Integer = -1
        Dim strSectionName As String = ""
        Dim strFieldName As String = ""
        Dim imgRtn As System.Drawing.Image = Nothing
        Try
            intDotPos = strVar.IndexOf(cstrDotSymbol)

            If intDotPos > 0 Then
                strSectionName = strVar.Substring(0, intDotPos)
                strFieldName = strVar.Substring(intDotPos + 1, strVar.Length - (intDotPos + 1))
                ToGetSQLValue(strSectionName, strFieldName, strPattern, imgRtn)
            End If


        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetSQLValue")
        Finally

        End Try

        Return imgRtn

    End Function

    ''' <summary>
    ''' Splits "section.field" at the first dot and fetches the formatted value. For "mainsql.qty"
    ''' the dot is at 7, giving section "mainsql" and field "qty". When no dot follows the first
    ''' character, the name itself is returned, so "[%Total%]" becomes "Total".
    ''' </summary>
    Private Function GetSQLValue(ByVal strVar As String, ByVal strPattern As String) As String

        '---Declaration
        Dim intDotPos As Integer = -1
        Dim strSectionName As String = ""
        Dim strFieldName As String = ""
        Dim strRtn As String = ""

        Try

            intDotPos = strVar.IndexOf(cstrDotSymbol)

            If intDotPos > 0 Then
                strSectionName = strVar.Substring(0, intDotPos)
                strFieldName = strVar.Substring(intDotPos + 1, strVar.Length - (intDotPos + 1))
                ToGetSQLValue(strSectionName, strFieldName, strPattern, strRtn)

            Else
                strRtn = strVar

            End If

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetSQLValue")
        Finally
        End Try
        Return strRtn

    End Function


    ''' <summary>
    ''' Resolves the first data marker in strIn to an image and drops the text around the marker.
    ''' When blnNeedParse is True, ParseSQL is applied to the variable name before the lookup,
    ''' whereas the text path applies it to the looked-up value. Returns Nothing when no valid
    ''' marker pair is found.
    ''' </summary>
    Private Function GetReportSQLImageValue( _
                ByVal strIn As String, _
                Optional ByVal blnNeedParse As Boolean = False) _
            As System.Drawing.Image

        '---Declaration
        Dim imgRtn As System.Drawing.Image = Nothing
        Dim BeginSectPos As Integer = -1
        Dim EndSectPos As Integer = -1
        Dim nLengthOfBeginSymbol As Integer = cstrRptVarBeginSymbol.Length
        Dim nLengthOfLastRtn As Integer = 0
        Dim objFillPattern As StringFormatPattern.StringFillPattern _
                = Nothing

        Try
            BeginSectPos = strIn.IndexOf(cstrRptVarBeginSymbol)
            EndSectPos = strIn.IndexOf(cstrRptVarEndSymbol)

            Dim strValue As String = ""
            Dim strFirstRtn As String
            Dim strLastRtn As String
            Dim strVarPattern As String
            Dim strVariable As String = ""
            Dim strPattern As String = ""

            strFirstRtn = ""
            strLastRtn = ""
            strVarPattern = ""

            'Determine whether got the "[%" and "%]"
            If BeginSectPos >= 0 And _
                    EndSectPos >= 0 And _
                    EndSectPos >= BeginSectPos + 2 Then

                'BeginSectionPos - 1 - 0 = BeginSectionPos - 1
                If BeginSectPos > 0 Then _
                        strFirstRtn = strIn.Substring(0, _
                                BeginSectPos)


                'EndSectionPos - 1 - (EndSectionPos + 1)
                nLengthOfLastRtn = strIn.Length - (EndSectPos + nLengthOfBeginSymbol)
                If nLengthOfLastRtn > 0 Then
                    strLastRtn = strIn.Substring( _
                                                EndSectPos + nLengthOfBeginSymbol, _
                                                nLengthOfLastRtn)
                End If

                'Prepare the variable name
                strVarPattern = strIn.Substring( _
                                            BeginSectPos + nLengthOfBeginSymbol, _
                                            EndSectPos - _
                                                    (BeginSectPos + nLengthOfBeginSymbol))

                GetVariableAndPattern(strVarPattern, strVariable, strPattern)

                '1. Get the value
                If blnNeedParse = True Then
                    strVariable = PareseSQLContent.PareseSQLText.ParseSQL(strVariable)
                End If

                imgRtn = GetSQLImageValue(strVariable, strPattern)
            End If

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetReportSQLImageValue")
        End Try


        Return imgRtn

    End Function


    ''' <summary>
    ''' Replaces the first "[%...%]" in strIn with its looked-up value and keeps the surrounding
    ''' text. For "Qty [%mainsql.qty%] pcs", Begin is 4 and End is 17. The prefix is "Qty ", the
    ''' suffix is the 23 - 19 = 4 characters " pcs", and the 11-character inner text "mainsql.qty"
    ''' is looked up. Only the first marker is handled, so callers repeat the call. The name and
    ''' pattern found come back through the optional ByRef arguments.
    ''' </summary>
    Private Sub GetReportSQLValue( _
            ByVal strIn As String, _
            ByRef strRtn As String, _
            Optional ByVal blnNeedParse As Boolean = False, _
            Optional ByRef strVariable As String = "", _
            Optional ByRef strPattern As String = "" _
            )

        '---Declaration
        Dim BeginSectPos As Integer = -1
        Dim EndSectPos As Integer = -1
        Dim nLengthOfBeginSymbol As Integer = cstrRptVarBeginSymbol.Length
        Dim nLengthOfLastRtn As Integer = 0
        Dim objFillPattern As StringFormatPattern.StringFillPattern _
                = Nothing
        Dim strValue As String = ""

        Try
            ' Both searches start at index 0, so a "%]" before the first "[%" fails the check
            ' below and the string comes back unchanged. The check does accept "[%%]", whose empty
            ' name resolves to "".
            BeginSectPos = strIn.IndexOf(cstrRptVarBeginSymbol)
            EndSectPos = strIn.IndexOf(cstrRptVarEndSymbol)

            Dim strFirstRtn As String
            Dim strLastRtn As String

            strFirstRtn = ""
            strLastRtn = ""
            Dim strVarPattern As String = ""

            'Determine whether got the "[%" and "%]"
            If BeginSectPos >= 0 And _
                    EndSectPos >= 0 And _
                    EndSectPos >= BeginSectPos + 2 Then

                'BeginSectionPos - 1 - 0 = BeginSectionPos - 1
                If BeginSectPos > 0 Then _
                        strFirstRtn = strIn.Substring(0, _
                                BeginSectPos)


                'EndSectionPos - 1 - (EndSectionPos + 1)
                nLengthOfLastRtn = strIn.Length - (EndSectPos + nLengthOfBeginSymbol)
                If nLengthOfLastRtn > 0 Then
                    strLastRtn = strIn.Substring( _
                                                EndSectPos + nLengthOfBeginSymbol, _
                                                nLengthOfLastRtn)
                End If

                'Prepare the variable name
                strVarPattern = strIn.Substring( _
                                            BeginSectPos + nLengthOfBeginSymbol, _
                                            EndSectPos - _
                                                    (BeginSectPos + nLengthOfBeginSymbol))

                GetVariableAndPattern(strVarPattern, strVariable, strPattern)

                '1. Get the value
                strValue = GetSQLValue(strVariable, strPattern)
                ' ParseSQL is applied to the substituted value only, never to the text around it.
                If blnNeedParse = True Then
                    strValue = PareseSQLContent.PareseSQLText.ParseSQL(strValue)
                End If

                strRtn = strFirstRtn + strValue + strLastRtn

            Else
                ' With no marker pair, the input is returned as it is, untrimmed.
                strRtn = strIn
            End If

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetReportSQLValue")
        End Try

    End Sub

    'Change the Line Counter
    Private Function GetReportEnvironmentValue(ByVal strIn As String) As String

        '---Declaration
        Dim BeginSectPos As Integer = -1
        ' Replaces the first "(%name{pattern}%)" with an environment value, matching the name
        ' case-insensitively. With m_Pages = 7, "Page (%pageno{000}%)" becomes "Page 007". An
        ' unknown name keeps its inner text with the markers removed, so "(%foo%)" becomes "foo".
        ' Returns Nothing if an exception occurs.
        Dim EndSectPos As Integer = -1
        Dim nLengthOfBeginSymbol As Integer = cstrRptConstBeginSymbol.Length
        Dim nLengthOfLastRtn As Integer = 0
        Dim objFillPattern As StringFormatPattern.StringFillPattern = Nothing
        Dim strVariable As String = ""
        Dim strPattern As String = ""
        Try
            BeginSectPos = strIn.IndexOf(cstrRptConstBeginSymbol)
            EndSectPos = strIn.IndexOf(cstrRptConstEndSymbol)

            Dim strFirstRtn As String
            Dim strLastRtn As String
            Dim strVarPattern As String

            strFirstRtn = ""
            strLastRtn = ""
            strVarPattern = ""

            'Determine whether got the "(%" and "%)"
            If BeginSectPos >= 0 And _
                    EndSectPos >= 0 And _
                    EndSectPos >= BeginSectPos + 2 Then

                'BeginSectionPos - 1 - 0 = BeginSectionPos - 1
                If BeginSectPos > 0 Then _
                        strFirstRtn = strIn.Substring(0, _
                                BeginSectPos)


                'EndSectionPos - 1 - (EndSectionPos + 1)
                nLengthOfLastRtn = strIn.Length - (EndSectPos + nLengthOfBeginSymbol)
                If nLengthOfLastRtn > 0 Then
                    strLastRtn = strIn.Substring( _
                                                EndSectPos + nLengthOfBeginSymbol, _
                                                nLengthOfLastRtn)
                End If

                'Prepare the variable name
                strVarPattern = strIn.Substring( _
                                            BeginSectPos + nLengthOfBeginSymbol, _
                                            EndSectPos - _
                                                    (BeginSectPos + nLengthOfBeginSymbol))

                GetVariableAndPattern(strVarPattern, strVariable, strPattern)

                Select Case strVariable.ToLower
                    Case "pageno"

                        ' Numbers and dates use .NET format strings, and an empty pattern gives
                        ' the default format.
                        strVarPattern = m_Pages.ToString(strPattern)

                    Case "reportid"
                        ' Text values go through the fill-pattern helper, filling from the left
                        ' like string columns.
                        objFillPattern = New StringFormatPattern.StringFillPattern(m_ReportID, strPattern, StringFormatPattern.StringFillPatternEnum.FillStringDirection.FromLeft)
                        strVarPattern = objFillPattern.PatternResult


                    Case "reportname"
                        objFillPattern = New StringFormatPattern.StringFillPattern(m_ReportName, strPattern, StringFormatPattern.StringFillPatternEnum.FillStringDirection.FromLeft)
                        strVarPattern = objFillPattern.PatternResult

                    Case "date"
                        ' Today carries a midnight time, so time parts of the pattern show 00:00;
                        ' "datetime" uses the current clock time instead.
                        strVarPattern = Today.ToString(strPattern)

                    Case "datetime"
                        strVarPattern = Now.ToString(strPattern)

                    Case "linecounter"
                        strVarPattern = m_LineCounter.ToString(strPattern)

                End Select

                Return (strFirstRtn + strVarPattern + strLastRtn)

            End If

            ' With no valid marker pair, the input comes back unchanged.
            Return strIn


        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetReportEnvironmentValue")
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Resolves the first data marker of strIn to an image, or of the stored template when strIn is
    ''' "", and keeps the image for OutputImage. A non-empty strIn also replaces the stored
    ''' template. Environment markers are not handled, and without a data marker pair the result is
    ''' Nothing.
    ''' </summary>
    Public Function GetImageContent(Optional ByVal strIn As String = "") As System.Drawing.Image

        '---Declaration
        Dim imgRtn As System.Drawing.Image = Nothing
        Dim BeginSectPos As Integer = 0
        Dim EndSectPos As Integer = 0


        Try

            ' Passing Nothing explicitly skips the lookup and sets OutputImage to Nothing.
            If strIn Is Nothing = False Then
                If strIn = "" Then
                    strIn = m_InString
                Else
                    m_InString = strIn
                End If
                BeginSectPos = strIn.IndexOf(cstrRptVarBeginSymbol)
                EndSectPos = strIn.IndexOf(cstrRptVarEndSymbol)

                If BeginSectPos >= 0 And _
                    EndSectPos >= 0 And _
                    EndSectPos >= BeginSectPos + 2 Then

                    imgRtn = GetReportSQLImageValue(strIn, False)


                End If
            End If


        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "GetImageContent")


        Finally

        End Try
        ' Updated on every path, so a failed lookup leaves OutputImage as Nothing.
        m_OutputImage = imgRtn
        Return imgRtn

    End Function

    ''' <summary>
    ''' Expands every marker in strIn, or in the stored template when strIn is Nothing, by
    ''' recursion. Each call replaces one marker, data markers before environment markers, then
    ''' recurses on the result without ParseSQL, so markers inside fetched values are expanded too.
    ''' The marker-free end result is trimmed. The outermost call saves last, so SQLFieldName shows
    ''' the marker that call replaced, or "" if it was an environment marker.
    ''' </summary>
    Public Function DetermineOutputValue( _
            Optional ByVal strIn As String = Nothing, _
            Optional ByVal blnNeedParse As Boolean = False) As String

        '---Declaration
        Dim strRtn As String = ""
        Dim BeginSectPos As Integer = 0
        Dim EndSectPos As Integer = 0

        Dim strFieldName As String = ""
        Dim strPattern As String = ""

        Try

            If strIn Is Nothing Then strIn = m_InString

            If strIn Is Nothing = False Then
                BeginSectPos = strIn.IndexOf(cstrRptVarBeginSymbol)
                EndSectPos = strIn.IndexOf(cstrRptVarEndSymbol)

                If BeginSectPos >= 0 And _
                        EndSectPos >= 0 And _
                        EndSectPos >= BeginSectPos + 2 Then

                    GetReportSQLValue(strIn, strRtn, blnNeedParse, strFieldName, strPattern)

                    ' An empty result stops the recursion and the method returns "", so "[%a.b%]"
                    ' over a DBNull cell yields "".
                    If Not strRtn = "" Then
                        strRtn = DetermineOutputValue(strRtn, False)
                    End If
                Else

                    BeginSectPos = strIn.IndexOf(cstrRptConstBeginSymbol)
                    EndSectPos = strIn.IndexOf(cstrRptConstEndSymbol)

                    If BeginSectPos >= 0 And _
                          EndSectPos >= 0 And _
                          EndSectPos >= BeginSectPos + 2 Then

                        strRtn = GetReportEnvironmentValue(strIn)
                        If Not strRtn = "" Then
                            strRtn = DetermineOutputValue(strRtn, False)
                        End If
                    Else
                        ' Only the final, marker-free string is trimmed.
                        strRtn = strIn.Trim
                    End If

                End If

            End If

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "DetermineOutputValue")

        Finally
        End Try
        ' Saved even after an exception, so OutputString then holds whatever strRtn had reached.
        m_OutputString = strRtn
        m_FieldName = strFieldName
        m_FormatPattern = strPattern
        Return strRtn

    End Function


    ''' <summary>
    ''' Performs the same expansion with a loop instead of recursion. blnNeedParse is passed to
    ''' every iteration, so ParseSQL applies to each substituted value; GetSubSQLDataSetValue
    ''' prepares its SQL text this way. The field name and pattern kept are those of the last data
    ''' marker replaced.
    ''' </summary>
    Public Function DetermineOutputValueLoop( _
                Optional ByVal strIn As String = Nothing, _
                Optional ByVal blnNeedParse As Boolean = False) As String


        '---Declaration
        Dim strRtn As String = ""
        Dim BeginSectPos As Integer = 0
        Dim EndSectPos As Integer = 0

        Dim strFieldName As String = ""
        Dim strPattern As String = ""

        Try

            If strIn Is Nothing Then strIn = m_InString

            If strIn Is Nothing = False Then

                ' Each pass replaces the first marker of the current text. The loop ends only when
                ' neither marker pair is found; an empty result ends it too, since "" contains no
                ' markers.
                Dim strTmp As String = strIn

                While True

                    BeginSectPos = strTmp.IndexOf(cstrRptVarBeginSymbol)
                    EndSectPos = strTmp.IndexOf(cstrRptVarEndSymbol)

                    If BeginSectPos >= 0 And _
                            EndSectPos >= 0 And _
                            EndSectPos >= BeginSectPos + 2 Then

                        GetReportSQLValue(strTmp, strRtn, blnNeedParse, strFieldName, strPattern)
                        strTmp = strRtn

                    Else

                        BeginSectPos = strTmp.IndexOf(cstrRptConstBeginSymbol)
                        EndSectPos = strTmp.IndexOf(cstrRptConstEndSymbol)
                        If BeginSectPos >= 0 And _
                                EndSectPos >= 0 And _
                                EndSectPos >= BeginSectPos + 2 Then

                            strRtn = GetReportEnvironmentValue(strTmp)
                            strTmp = strRtn
                        Else
                            strRtn = strTmp.Trim
                            Exit While
                        End If
                    End If
                End While


            End If

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "DetermineOutputValueLoop")

        Finally
        End Try
        m_OutputString = strRtn
        m_FieldName = strFieldName
        m_FormatPattern = strPattern
        Return strRtn

    End Function

    ''' <summary>
    ''' Recursive expansion that also returns the value, field name and pattern through ByRef
    ''' arguments. The recursive calls use strTmpName for the name, so strFieldName keeps the field
    ''' of the first data marker. strFormatPattern is passed down and ends with the pattern of the
    ''' last data marker. Only the first call applies ParseSQL.
    ''' </summary>
    Public Sub DetermineFieldAndOutputValue( _
                Optional ByVal strIn As String = Nothing, _
                Optional ByVal blnNeedParse As Boolean = False, _
                Optional ByRef strFieldValue As String = "", _
                Optional ByRef strFieldName As String = "", _
                Optional ByRef strFormatPattern As String = "")
        '---Declaration
        Dim BeginSectPos As Integer = 0
        Dim EndSectPos As Integer = 0
        Dim strTmpName As String = ""

        Try

            If strIn Is Nothing Then strIn = m_InString

            If strIn Is Nothing = False Then
                BeginSectPos = strIn.IndexOf(cstrRptVarBeginSymbol)
                EndSectPos = strIn.IndexOf(cstrRptVarEndSymbol)

                If BeginSectPos >= 0 And _
                        EndSectPos >= 0 And _
                        EndSectPos >= BeginSectPos + 2 Then

                    GetReportSQLValue(strIn, _
                            strFieldValue, _
                            blnNeedParse, _
                            strFieldName, _
                            strFormatPattern)

                    If Not strFieldValue = "" Then
                        ' strFieldValue is both the input and the output slot. The input is copied
                        ' into strIn by value at the call, so reusing the same variable does not
                        ' disturb the parse.
                        DetermineFieldAndOutputValue(strFieldValue, False, strFieldValue, strTmpName, strFormatPattern)
                    End If
                Else

                    BeginSectPos = strIn.IndexOf(cstrRptConstBeginSymbol)
                    EndSectPos = strIn.IndexOf(cstrRptConstEndSymbol)

                    If BeginSectPos >= 0 And _
                            EndSectPos >= 0 And _
                            EndSectPos >= BeginSectPos + 2 Then
                        strFieldValue = GetReportEnvironmentValue(strIn)
                        If Not strFieldValue = "" Then
                            DetermineFieldAndOutputValue(strFieldValue, False, strFieldValue, strTmpName, strFormatPattern)
                        End If
                    Else
                        strFieldValue = strIn.Trim
                    End If

                End If
            End If

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "DetermineFieldAndOutputValue")

        Finally
        End Try
        m_OutputString = strFieldValue
        m_FieldName = strFieldName
        m_FormatPattern = strFormatPattern

    End Sub

    ''' <summary>
    ''' Loop form of the method above. Through bFirstIn, ParseSQL applies only to the first marker
    ''' replaced, whether data or environment. strFieldName is filled from the first data marker
    ''' only when the caller passes it empty, and strFormatPattern ends with the pattern of the last
    ''' data marker.
    ''' </summary>
    Public Sub DetermineFieldAndOutputValueLoop( _
            Optional ByVal strIn As String = Nothing, _
            Optional ByVal blnNeedParse As Boolean = False, _
            Optional ByRef strFieldValue As String = "", _
            Optional ByRef strFieldName As String = "", _
            Optional ByRef strFormatPattern As String = "")

        '---Declaration
        Dim BeginSectPos As Integer = 0
        Dim EndSectPos As Integer = 0
        Dim strTmpName As String = ""
        Dim bFirstIn As Boolean = True

        Try

            If strIn Is Nothing Then strIn = m_InString

            If strIn Is Nothing = False Then

                Dim strTmp As String = strIn
                While True

                    BeginSectPos = strTmp.IndexOf(cstrRptVarBeginSymbol)
                    EndSectPos = strTmp.IndexOf(cstrRptVarEndSymbol)

                    If BeginSectPos >= 0 And _
                        EndSectPos >= 0 And _
                        EndSectPos >= BeginSectPos + 2 Then

                        GetReportSQLValue(strTmp, _
                            strFieldValue, _
                            blnNeedParse, _
                            strTmpName, _
                            strFormatPattern)

                        ' After the first replacement the flag is cleared, so later replacements,
                        ' including markers found inside fetched values, are not passed through
                        ' ParseSQL.
                        If bFirstIn = True Then
                            bFirstIn = False
                            blnNeedParse = False
                        End If

                        If strFieldName = "" Then
                            strFieldName = strTmpName
                        End If
                        strTmp = strFieldValue

                    Else

                        BeginSectPos = strTmp.IndexOf(cstrRptConstBeginSymbol)
                        EndSectPos = strTmp.IndexOf(cstrRptConstEndSymbol)

                        If BeginSectPos >= 0 And _
                            EndSectPos >= 0 And _
                            EndSectPos >= BeginSectPos + 2 Then

                            strFieldValue = GetReportEnvironmentValue(strTmp)

                            ' An environment marker handled first also uses up the single parse,
                            ' so a data marker reached afterwards is not parsed.
                            If bFirstIn = True Then
                                bFirstIn = False
                                blnNeedParse = False
                            End If

                            strTmp = strFieldValue

                        Else
                            strFieldValue = strTmp.Trim
                            Exit While
                        End If
                    End If

                End While
            End If

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "DetermineFieldAndOutputValueLoop")

        Finally
        End Try
        m_OutputString = strFieldValue
        m_FieldName = strFieldName
        m_FormatPattern = strFormatPattern

    End Sub

    Public ReadOnly Property ErrorException() As Exception
        Get
            Return m_ExObj
        End Get
    End Property


    ''' <summary>
    ''' Nothing is ignored and the previous cell is kept.
    ''' </summary>
    Public WriteOnly Property CurrentCell() As TRPTCellStruct
        Set(ByVal Value As TRPTCellStruct)
            If Value Is Nothing = False Then m_CurrentCell = Value
        End Set
    End Property


    Public WriteOnly Property ShowErrorOnScreen() As Boolean
        Set(ByVal Value As Boolean)
            m_blnShowErrOnScreen = Value
        End Set

    End Property


    ''' <summary>
    ''' Assigning Nothing keeps the current list object and sets its HeaderNode to Nothing, rather
    ''' than dropping the reference.
    ''' </summary>
    Public WriteOnly Property XMLLinkedList() As CList
        Set(ByVal Value As CList)
            If Not Value Is Nothing Then
                m_XMLList = Value
            ElseIf Not m_XMLList Is Nothing Then
                m_XMLList.HeaderNode = Nothing
            End If
        End Set

    End Property

    ''' <summary>
    ''' Field name saved by the last Determine* call; which marker it belongs to depends on the
    ''' method used.
    ''' </summary>
    Public ReadOnly Property SQLFieldName() As String
        Get
            Return m_FieldName
        End Get

    End Property

    Public ReadOnly Property OutputFormatPattern() As String
        Get
            Return m_FormatPattern
        End Get

    End Property

    ''' <summary>
    ''' The value is trimmed, so Nothing throws a NullReferenceException here. An empty string turns
    ''' file logging off.
    ''' </summary>
    Public WriteOnly Property ErrorLogFile() As String
        Set(ByVal Value As String)
            m_ErrLogFile = Value.Trim
        End Set

    End Property

    ''' <summary>
    ''' Nothing becomes "", which then serves as the first search key in GetSQLInfo.
    ''' </summary>
    Public WriteOnly Property CurrentReportKey() As String
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                m_CurrRptKey = Value.Trim
            Else
                m_CurrRptKey = ""
            End If
        End Set

    End Property

    ''' <summary>
    ''' Nothing is ignored and the old template is kept. Trimming means leading and trailing spaces
    ''' of the template never reach the output.
    ''' </summary>
    Public WriteOnly Property NeedDetermineValue() As String
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                m_InString = Value.Trim
            End If
        End Set
    End Property

    Public ReadOnly Property OutputString() As String
        Get
            Return m_OutputString
        End Get
    End Property

    Public ReadOnly Property OutputImage() As System.Drawing.Image
        Get
            Return m_OutputImage
        End Get
    End Property

    Public Property NeedGetDBValue() As Boolean
        Set(ByVal Value As Boolean)
            m_NeedToSearchDB = Value
        End Set
        Get
            Return m_NeedToSearchDB
        End Get

    End Property

    ''' <summary>
    ''' Zero-based row index into table 0 for "mainsql" markers; no range check happens here.
    ''' </summary>
    Public WriteOnly Property MainDataSetCurrentRow() As Integer
        Set(ByVal Value As Integer)
            m_CurrentMainSQLRow = Value
        End Set

    End Property

    ''' <summary>
    ''' Assigning Nothing clears and disposes the DataSet set earlier. That is the caller's own
    ''' object, since only the reference was stored, so callers must not use it afterwards.
    ''' </summary>
    Public WriteOnly Property MainSQLDataSet() As DataSet
        Set(ByVal Value As DataSet)
            If Not Value Is Nothing Then
                m_MainDataSet = Value
            ElseIf Not m_MainDataSet Is Nothing Then
                m_MainDataSet.Clear()
                m_MainDataSet.Dispose()
                m_MainDataSet = Nothing
            End If
        End Set

    End Property

    Public WriteOnly Property CurrentPage() As Integer
        Set(ByVal Value As Integer)
            m_Pages = Value
        End Set

    End Property

    Public WriteOnly Property ReportID() As String
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                m_ReportID = Value.Trim
            Else
                m_ReportID = ""
            End If
        End Set
    End Property

    Public WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            If Not Value Is Nothing Then
                m_ReportName = Value.Trim
            Else
                m_ReportName = ""
            End If
        End Set
    End Property

    Public WriteOnly Property LineCounter() As Integer
        Set(ByVal Value As Integer)
            m_LineCounter = Value
        End Set

    End Property

    ''' <summary>
    ''' Sets all defaults; the other constructors chain through here first.
    ''' </summary>
    Public Sub New()
        InitialPropertyValue()

    End Sub

    ''' <summary>
    ''' A Nothing log path makes Trim throw out of this constructor, after the on-screen flag has
    ''' already been set.
    ''' </summary>
    Public Sub New(ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)
        Me.New()
        m_blnShowErrOnScreen = ShowErrorOnScreen
        m_ErrLogFile = ErrorLogFile.Trim
    End Sub

    ''' <summary>
    ''' The Try catches a Nothing log path and reports it through ClassErrorHandle. The log path
    ''' then stays "", the list is not stored, and the exception is available through
    ''' ErrorException.
    ''' </summary>
    Public Sub New(ByVal XMLLinkedList As CList, ByVal ShowErrorOnScreen As Boolean, ByVal ErrorLogFile As String)

        Me.New()

        Try
            m_blnShowErrOnScreen = ShowErrorOnScreen
            m_ErrLogFile = ErrorLogFile.Trim
            ' A Nothing list leaves m_XMLList as Nothing, since New() has just cleared it.
            If Not XMLLinkedList Is Nothing Then
                m_XMLList = XMLLinkedList
            ElseIf Not m_XMLList Is Nothing Then
                m_XMLList.HeaderNode = Nothing
            End If

        Catch objException As Exception
            If m_ExObj Is Nothing Then ClassErrorHandle(objException, "New - XMLLinkedList")

        Finally

        End Try

    End Sub

End Class
