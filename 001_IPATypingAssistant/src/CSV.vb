Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Reads the comma-separated chart tables of the resources into the tables that CreateDataTable adds.
''' </summary>
Public Class CSV

    ''' <summary>
    ''' The first line names the columns and each further line is a row. Fields may be quoted, and a
    ''' missing or empty field is "".
    ''' </summary>
    Public Shared Sub ReadResourceintoDataset(ByVal Text As String, ByVal DSet As DataSet, ByVal TBL As Integer)
        Dim Table As DataTable = DSet.Tables(TBL)
        Using Parser As New TextFieldParser(New IO.StringReader(Text))
            Parser.SetDelimiters(",")
            Parser.HasFieldsEnclosedInQuotes = True
            Parser.TrimWhiteSpace = False
            For Each ColumnName As String In Parser.ReadFields()
                Table.Columns.Add(ColumnName, GetType(String))
            Next
            While Not Parser.EndOfData
                Dim Fields As String() = Parser.ReadFields()
                Dim Row As DataRow = Table.NewRow()
                For Column = 0 To Table.Columns.Count - 1
                    If Column < Fields.Length Then Row(Column) = Fields(Column) Else Row(Column) = ""
                Next
                Table.Rows.Add(Row)
            End While
        End Using
    End Sub

End Class
