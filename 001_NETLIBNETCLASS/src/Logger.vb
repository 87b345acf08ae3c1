' Keeps one in-memory log shared by every caller through Shared fields: a DataSet whose single
' table holds one row per entry, plus a start time, extra history text and the last exception.
' LOG_DATA_SET starts as Nothing, so VAR_PREPARE_LOG has to run before Tables(0) is read or
' written. On each call it builds the table if none exists, and once the table passes 5000 rows it
' throws the whole log away and starts again. LOG_CSS_STYLE supplies the opening of an HTML page
' whose classes lay out each entry as a header, divider, content and footer block in one of four
' colour groups.
Partial Public Class Toolkit
    Partial Public Class Logger

        ''' <summary>
        ''' Set when the class is first initialised and set again each time VAR_PREPARE_LOG discards
        ''' a full log, so it marks the start of the current log.
        ''' </summary>
        Private Shared APPLICATION_STARTED As DateTime = Now() 'Marks when Application was Initiated.
        ''' <summary>
        ''' Holds one DataSet with a single table, LOG_TABLE, once VAR_PREPARE_LOG has run.
        ''' </summary>
        Private Shared LOG_DATA_SET As DataSet = Nothing 'Holds log DataSet values
        Private Shared TOOL_LAST_TIMESTAMP As DateTime 'Stores Last TimeSpan for comparison.
        Private Shared LOG_HISTORY As String = "" 'Holds Addition LOG String Values
        Private Shared LOG_ERROR_CACHE As System.Exception = Nothing 'Holds Last Error Entry
        ''' <summary>
        ''' Public and not ReadOnly, so any caller can read or change this marker text.
        ''' </summary>
        Public Shared LOG_DIVIDER_FLAG As String = "#LOG_RAISEFLAG:DIVIDER;"
        ''' <summary>
        ''' Holds only the page head and the opening body tag, so entries have to be appended after
        ''' it. Widths per entry are header 20%, divider 2%, content 45% and footer 6%. The content
        ''' classes use pre-wrap to keep line breaks in messages. Suffixes set the colour: INFO
        ''' black, COM grey, ERR blue (#6666FF), WAR red (#E50000).
        ''' </summary>
        Private Shared ReadOnly LOG_CSS_STYLE As String = "<html>" & vbNewLine &
                                                         "   <header>" & vbNewLine &
                                                         "       <style>" & vbNewLine &
                                                         "       .LOG_BLOCK {display: block; width: 100%; font-size: 12px; margin-bottom: 5px; vertical-align: top;}" & vbNewLine &
                                                         "       .HEADER_INFO {display: inline-block; width: 20%; min-width: 150px; color: #000000; margin-right: 5px; vertical-align: top;}" & vbNewLine &
                                                         "       .HEADER_COM {display: inline-block; width: 20%; min-width: 150px; color: #AAAAAA; margin-right: 5px; vertical-align: top;}" & vbNewLine &
                                                         "       .HEADER_ERR {display: inline-block; width: 20%; min-width: 150px; color: #6666FF; margin-right: 5px; vertical-align: top;}" & vbNewLine &
                                                         "       .HEADER_WAR {display: inline-block; width: 20%; min-width: 150px; color: #E50000; margin-right: 5px; vertical-align: top;}" & vbNewLine &
                                                         "       .DIV_INFO {display: inline-block; width: 2%; min-width: 40px; color: #000000; text-align: center; margin-right: 5px; vertical-align: top;}" & vbNewLine &
                                                         "       .DIV_COM {display: inline-block; width: 2%; min-width: 40px; color: #AAAAAA; text-align: center; margin-right: 5px; vertical-align: top;}" & vbNewLine &
                                                         "       .DIV_ERR {display: inline-block; width: 2%; min-width: 40px; color: #6666FF; text-align: center; margin-right: 5px; vertical-align: top;}" & vbNewLine &
                                                         "       .DIV_WAR {display: inline-block; width: 2%; min-width: 40px; color: #E50000; text-align: center; margin-right: 5px; vertical-align: top;}" & vbNewLine &
                                                         "       .CONTENT_INFO {display: inline-block; width: 45%; min-width: 200px; color: #000000; vertical-align: top; white-space:pre-wrap;}" & vbNewLine &
                                                         "       .CONTENT_COM {display: inline-block; width: 45%; min-width: 200px; color: #AAAAAA; vertical-align: top; white-space:pre-wrap;}" & vbNewLine &
                                                         "       .CONTENT_ERR {display: inline-block; width: 45%; min-width: 200px; color: #6666FF; vertical-align: top; white-space:pre-wrap;}" & vbNewLine &
                                                         "       .CONTENT_WAR {display: inline-block; width: 45%; min-width: 200px; color: #E50000; vertical-align: top; white-space:pre-wrap;}" & vbNewLine &
                                                         "       .FOOTER_INFO {display: inline-block; width: 6%; min-width: 70px; color: #000000; text-align: center; vertical-align: top;}" & vbNewLine &
                                                         "       .FOOTER_COM {display: inline-block; width: 6%; min-width: 70px; color: #AAAAAA; text-align: center; vertical-align: top;}" & vbNewLine &
                                                         "       .FOOTER_ERR {display: inline-block; width: 6%; min-width: 70px; color: #6666FF; text-align: center; vertical-align: top;}" & vbNewLine &
                                                         "       .FOOTER_WAR {display: inline-block; width: 6%; min-width: 70px; color: #E50000; text-align: center; vertical-align: top;}" & vbNewLine &
                                                         "       </style>" & vbNewLine &
                                                         "   </header>" & vbNewLine &
                                                         "<body>" & vbNewLine
        ''' <summary>
        ''' With 5001 rows the first test is true: the set, start time and history are cleared, and
        ''' the second block rebuilds an empty table. With exactly 5000 rows nothing is cleared.
        ''' </summary>
        Private Shared Sub VAR_PREPARE_LOG()
            'Prepare RAM for log items
            If (LOG_DATA_SET IsNot Nothing AndAlso LOG_DATA_SET.Tables.Count > 0 AndAlso LOG_DATA_SET.Tables(0).Rows.Count > 5000) Then
                ' Clearing the reference makes the next If rebuild the table, so every earlier row
                ' is lost rather than trimmed.
                LOG_DATA_SET = Nothing
                APPLICATION_STARTED = Now()
                ' History is reset together with the table, while LOG_ERROR_CACHE and
                ' TOOL_LAST_TIMESTAMP keep their values.
                LOG_HISTORY = ""
            End If
            'Check if DataSet existing
            If LOG_DATA_SET Is Nothing Then
                'Create New LOG_DATA_SET DataTable
                Dim LOG_TABLE As New DataTable("LOG_TABLE")
                ' Columns are added by name only, so each one has the DataTable default type
                ' String and times and spans are stored as text.
                LOG_TABLE.Columns.Add("LOG_TYPE")
                LOG_TABLE.Columns.Add("LOG_TITLE")
                LOG_TABLE.Columns.Add("LOG_MESSAGE")
                LOG_TABLE.Columns.Add("LOG_TIME")
                LOG_TABLE.Columns.Add("LOG_TIME_SPAN")
                'Create LOG_DATA_SET Object
                LOG_DATA_SET = New DataSet
                ' The table goes in at index 0, the index the row-count check above reads.
                LOG_DATA_SET.Tables.Add(LOG_TABLE)
            End If
        End Sub
    End Class
End Class
