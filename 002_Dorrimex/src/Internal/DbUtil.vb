Imports System
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Internal
Public Class DbUtil

#Region "ConvertDataReaderToDataTable"
    ''' <summary>
    ''' Similar to the other function except that ConvertReaderToDataTable will not return SchemaTable. 
    ''' If you need SchemaTable then call ConvertReaderToDataTable and provide SchemaTable (passed by reference) 
    ''' before calling this function so you don't have to go back to database again only for SchemaTable.
    ''' </summary>
    ''' <param name="reader">IDataReader to get data from and convert it to DataTable.</param>
    ''' <param name="MaxRows">Specify the maximum numbers of row (records with in datareader) to convert.</param>
    ''' <param name="isEOF">If IsEOF = true then DataTable can't fit all Rows and you need to convert next set of rows (if required). If IsEOF = false then assume that there will be at least one more Read.</param>
    Public Shared Function ConvertReaderToDataTable(ByVal reader As IDataReader, _
    ByVal MaxRows As Integer, ByRef isEOF As Boolean) As DataTable
        Dim SchemaTable As DataTable
        Return ConvertReaderToDataTable(reader, SchemaTable, MaxRows, isEOF)
    End Function

    ''' <summary>
    ''' Convert DataReader to DataTable with appropriate schema.
    ''' <PRE>
    ''' Be careful. Since there is no connection information in DataReader so when using this function we will loose asociation
    ''' of DataTable with Connection Information.
    ''' You should always free/close Connection.
    ''' This function closes the DataReader.
    ''' </PRE>
    ''' </summary>
    ''' <param name="reader">IDataReader to get data from and convert it to DataTable.</param>
    ''' <param name="SchemaTable">DataTable returned from GetSchemaTable() of the DataReader. If SchemaTable is Nothing then a new SchemaTable will be returned back.</param>
    ''' <param name="MaxRows">Specify the maximum numbers of row (records with in datareader) to convert.</param>
    ''' <param name="isEOF">If IsEOF = True then DataTable can't fit all Rows and you need to convert next set of rows (if required). If IsEOF = False then assume that there will be at least one more Read.</param>
    Public Shared Function ConvertReaderToDataTable(ByVal reader As IDataReader, _
    ByRef SchemaTable As DataTable, ByVal MaxRows As Integer, ByRef isEOF As Boolean) As DataTable

        Dim count As Integer
        Dim colcount As Integer
        Dim ReturnDataTable As DataTable
        Dim DCol As DataColumn
        Dim Name As String
        Dim SchemaRow As DataRow
        Dim ReturnRow As DataRow

        SchemaTable = reader.GetSchemaTable()
        ReturnDataTable = New DataTable()

        'SchemaTable Exists
        For colcount = 0 To SchemaTable.Rows.Count - 1
            SchemaRow = SchemaTable.Rows(colcount)
            Name = CStr(SchemaRow("ColumnName"))
            DCol = New DataColumn(Name, CType(SchemaRow("DataType"), Type))
            ReturnDataTable.Columns.Add(DCol)
        Next

        count = 0

        While count < MaxRows AndAlso reader.Read()
            ReturnRow = ReturnDataTable.NewRow()
            For colcount = 0 To reader.FieldCount - 1
                ReturnRow(colcount) = reader.GetValue(colcount)
            Next
            ReturnDataTable.Rows.Add(ReturnRow)
            count = count + 1
        End While

        Try
            isEOF = Not (reader.Read())
        Catch
            isEOF = True
        End Try

        reader.Close()

        Return (ReturnDataTable)
    End Function

    ''' <summary>
    ''' Convert DataReader to DataTable with appropriate schema.
    ''' Be careful. Since there is no connection information in DataReader so when using this function we will loose asociation
    ''' of DataTable with Connection Information.
    ''' You should always free/close Connection.
    ''' This function closes the DataReader.
    ''' </summary>
    ''' <param name="reader">IDataReader to get data from and convert it to DataTable.</param>
    ''' <param name="RecordsMaxLimit">Maximum Number of records to be returned in DataTable.</param>
    Public Shared Function ConvertReaderToDataTable(ByVal reader As IDataReader, ByVal RecordsMaxLimit As Integer) As DataTable
        Dim count As Integer
        Dim colcount As Integer
        Dim ReturnDataTable As DataTable
        Dim DCol As DataColumn
        Dim Name As String
        Dim SchemaRow As DataRow
        Dim ReturnRow As DataRow

        Dim SchemaTable As DataTable = reader.GetSchemaTable()
        ReturnDataTable = New DataTable()

        'SchemaTable Exists
        For colcount = 0 To SchemaTable.Rows.Count - 1
            SchemaRow = SchemaTable.Rows(colcount)
            Name = CStr(SchemaRow("ColumnName"))
            DCol = New DataColumn(Name, CType(SchemaRow("DataType"), Type))
            ReturnDataTable.Columns.Add(DCol)
        Next

        count = 0

        While reader.Read() And count < RecordsMaxLimit
            ReturnRow = ReturnDataTable.NewRow()
            For colcount = 0 To reader.FieldCount - 1
                ReturnRow(colcount) = reader.GetValue(colcount)
            Next
            ReturnDataTable.Rows.Add(ReturnRow)
            count = count + 1
        End While

        reader.Close()
        Return (ReturnDataTable)
    End Function

    ''' <summary>
    ''' Similar to the other function except that ConvertReaderToDataTable will return only the current row.
    ''' Typical usage of this function will be to get current row and even with a for next loop. Since datareader will always 
    ''' reference current row. If the current row does not exists, then an empty datatable may be returned.
    ''' </summary>
    ''' <param name="reader">IDataReader to get the "Current" record/row and also the schema information. This function does not free/close the DataReader.</param>
    Public Shared Function ConvertReaderCurrRowToDataTable(ByVal reader As IDataReader) As DataTable
        Dim colcount As Integer
        Dim ReturnDataTable As DataTable
        Dim DCol As DataColumn
        Dim Name As String
        Dim SchemaRow As DataRow
        Dim ReturnRow As DataRow

        Dim SchemaTable As DataTable = reader.GetSchemaTable()
        ReturnDataTable = New DataTable()

        'SchemaTable Exists
        For colcount = 0 To SchemaTable.Rows.Count - 1
            SchemaRow = SchemaTable.Rows(colcount)
            Name = CStr(SchemaRow("ColumnName"))
            DCol = New DataColumn(Name, CType(SchemaRow("DataType"), Type))
            ReturnDataTable.Columns.Add(DCol)
        Next

        Try
            ReturnRow = ReturnDataTable.NewRow()
            For colcount = 0 To reader.FieldCount - 1
                ReturnRow(colcount) = reader.GetValue(colcount)
            Next
            ReturnDataTable.Rows.Add(ReturnRow)
        Catch
            'just catch the exception of no such row, so it will send the datatable returned as Empty DataTable
        End Try
        Return (ReturnDataTable)
    End Function

#End Region

End Class
End Namespace
