Option Explicit On 
Option Strict On

''' <summary>
''' Lookup tables of the reserved report tag and attribute names. Every entry is lower case and
''' every search trims and lowercases its argument first, so a new entry written with capitals could
''' never match.
''' </summary>
Public Class TRPTReservedXMLElement

    '<summary>
    'array containing the Element defined in Report XML tag
    '</summary>
    Private m_ReservedElement() As String = _
        New String() {"report", _
                "output_media", "output_filename", _
                "report_type", "measure_type", "default_font", _
                "default_fontsize", "paper_size", _
                "printer_resolution", "paper_direction", _
                "page_break", "left_margin", _
                "right_margin", "top_margin", _
                "bottom_margin", "tts_encrypted", _
                "output_printer", "mainsql", _
                "subsql", "connection_type", _
                "connection_string", "sql_statement", _
                "cell", "content_type", _
                "content_justify", "content_format", _
                "content_pattern", "font", _
                "fontsize", "foreground_color", _
                "background_color", "content", _
                "length", "line_width", _
                "line_color", "total_field", _
                "counter_field", _
                "drawline_before", "drawline_after"}
    '<summary>
    'array containing the attribute defined in Report XML tag
    '</summary>
    Private m_ReservedAttribute() As String = New String() {"name", "id", "col1", "row1", "col2", "row2", "cellwidth", "cellheight", "break_level", "line_before", "line_after", "print_subtotal", "print_total"}
    '<summary>
    'array containing all element have attribute 
    '</summary>
    Private m_ElementWithAttr() As String = New String() {"report", "subsql", "cell"}
    '<summary>
    'array containing root element
    '</summary>
    Private m_RootElement() As String = New String() {"report_configuration", "database_connection", "report_header", _
                   "report_detail_header", "report_detail", "report_footer", "report_control_break"}

    '<summary>
    'search whether the give tag is report xml tag,
    'the comparing is not case-sensitive
    '</summary>
    '<param name="SearchValue">String value of the xml tag</param>
    '<returns>Boolean value whether the string specified is report tag</returns>
    '<remarks>Any report tag or root tag will be true</remarks>
    Public Function SearchElement(ByVal SearchValue As String) As Boolean

        Dim i As Integer
        Dim blnChk As Boolean

        blnChk = False
        ' A Nothing argument throws here. An empty or blank value skips the search and returns
        ' False. Surrounding blanks and case are ignored, so "  Cell " matches "cell".
        SearchValue = SearchValue.Trim.ToLower

        'search Element
        If SearchValue <> "" Then

            For i = m_ReservedElement.GetLowerBound(0) To m_ReservedElement.GetUpperBound(0)

                If SearchValue.CompareTo(m_ReservedElement(i)) = 0 Then

                    blnChk = True
                    Exit For
                End If

            Next

            'if not report tag element, search root element
            If Not blnChk Then

                ' Root names are checked only when no report tag matched, so a section name such
                ' as "report_header" also returns True here.
                For i = m_RootElement.GetLowerBound(0) To m_RootElement.GetUpperBound(0)

                    If SearchValue.CompareTo(m_RootElement(i)) = 0 Then

                        blnChk = True
                        Exit For
                    End If

                Next
            End If

        End If

        Return blnChk

    End Function

    '<summary>
    'search whether is a root element in TransAction Report Xml File
    '</summary>
    '<param name="SearchValue">String of the xml tag</param>
    '<returns>Boolean value whether is root element</returns>
    Public Function IsRootElement(ByVal SearchValue As String) As Boolean

        Dim i As Integer
        Dim blnChk As Boolean

        blnChk = False
        ' Only the seven section names count as root elements. "report" is a report tag but
        ' returns False here.
        SearchValue = SearchValue.Trim.ToLower

        'search root element
        If SearchValue <> "" Then

            For i = m_RootElement.GetLowerBound(0) To m_RootElement.GetUpperBound(0)

                If SearchValue.CompareTo(m_RootElement(i)) = 0 Then

                    blnChk = True
                    Exit For
                End If

            Next
        End If

        Return blnChk

    End Function

    '<summary>
    'search whether element need to have an attribute tag in TransAction Report Xml File
    '</summary>
    '<param name="SearchValue">String of the element</param>
    '<returns>Boolean value whether element needs attribute</returns>
    Public Function ElementNeedAttribute(ByVal SearchValue As String) As Boolean

        Dim i As Integer
        Dim blnChk As Boolean

        blnChk = False
        ' Only the names in m_ElementWithAttr return True. An element accepted by SearchElement
        ' but absent from that list returns False.
        SearchValue = SearchValue.Trim.ToLower

        'search match element
        If SearchValue <> "" Then

            For i = m_ElementWithAttr.GetLowerBound(0) To m_ElementWithAttr.GetUpperBound(0)

                If SearchValue.CompareTo(m_ElementWithAttr(i)) = 0 Then

                    blnChk = True
                    Exit For
                End If

            Next
        End If

        Return blnChk

    End Function

    '<summary>
    'search whether the give tag is transaction report xml attribute tag,
    'the comparing is not case-sensitive
    '</summary>
    '<param name="SearchValue">String value in attribute</param>
    '<returns>Boolean value whether the string specified is report attribute tag</returns>
    Public Function SearchAttribute(ByVal SearchValue As String) As Boolean

        Dim i As Integer
        Dim blnChk As Boolean

        blnChk = False
        ' The same trim and lowercase rule applies to attributes, so "ID" and " id " both return
        ' True.
        SearchValue = SearchValue.Trim.ToLower

        'search Attribute tag
        If SearchValue <> "" Then

            For i = m_ReservedAttribute.GetLowerBound(0) To m_ReservedAttribute.GetUpperBound(0)

                If SearchValue.CompareTo(m_ReservedAttribute(i)) = 0 Then

                    blnChk = True
                    Exit For
                End If

            Next
        End If

        Return blnChk

    End Function
End Class
