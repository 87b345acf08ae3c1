' Normalises the value cells of one grid row to match each value column's data type:
' text-formatted, decimal and numeric columns have their values converted, and blank date-picker
' columns receive the current date and time. Data-type entries and value columns are paired by
' position in the two cached lists.
Partial Public Class NETOC
    Partial Public Class DataGridViewHelpers

        Partial Public Class _VHEADER
            ' setup

            Private Sub CTL_APPLY_INPUT_ADJUSTMENTS(ByVal ROW_INDEX As Integer)
                ' view
                Toolkit.ArgumentValidator.VAR_VALIDATE_DISPOSED(CACHE_DATAGRIDVIEW_CONTROL, "CACHE_DATAGRIDVIEW_CONTROL")

                ' control
                Toolkit.ArgumentValidator.VAR_VALIDATE_RANGE(ROW_INDEX, "ROW_INDEX", 0, CACHE_DATAGRIDVIEW_CONTROL.RowCount - 1)

                ' process
                Try
                    Dim ROW_CELL As DataGridViewCell = Nothing
                    Dim COL_INDEX As Integer = 0

                    ' The loop bound comes from the data-type list, but the same index also reads
                    ' the value-column list, so both lists must have the same length and order.
                    COL_INDEX = 0
                    While CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE.Count > COL_INDEX
                        ' The cell is addressed by the column's own grid Index, not by COL_INDEX,
                        ' so value columns need not be adjacent or first in the grid.
                        ROW_CELL = CACHE_DATAGRIDVIEW_CONTROL.Item(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COL_INDEX).Index, ROW_INDEX)

                        ' ensure that cfrmat column will be converted in cformat 
                        If CTL_DATATYPE_CFORMAT(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(COL_INDEX)) Then
                            ' The type checks run in this order and the first match wins, so a
                            ' type that passes both the CFORMAT and decimals tests is only
                            ' formatted.
                            ROW_CELL.Value = VbConversions.CFORMAT(VbConversions.NVAL(ROW_CELL.Value, ""), 2, "")
                        ElseIf CTL_DATATYPE_DECIMALS(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(COL_INDEX)) = True Then
                            ROW_CELL.Value = VbConversions.NVAL(ROW_CELL.Value, "")
                        ElseIf CTL_DATATYPE_NUMERIC(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(COL_INDEX)) Then
                            ROW_CELL.Value = VbConversions.NVALL(ROW_CELL.Value, "")
                        ElseIf NETOC.DataGridViewHelpers._TYPE.CTL_IS_DATETIME_PICKER(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COL_INDEX)) Then
                            If Toolkit.StringHelper.VAR_IS_BLANK(ROW_CELL.Value, False) Then
                                ' DateAndTime.Now carries the time of day as well as the date, and
                                ' filled dates are never overwritten.
                                ROW_CELL.Value = DateAndTime.Now
                            End If
                        End If

                        COL_INDEX += 1
                    End While
                Catch ex As Exception
                    ' The error is logged and then rethrown, so the caller still sees the failure.
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
        End Class

    End Class
End Class
