Imports System.Data.SqlClient
Imports Spotlight.Data
Imports Spotlight.Diagnostics

Namespace ClientServices.Utilities
    ''' <summary>
    ''' Builds SQL text by joining strings for generic table editing and runs it through the base
    ''' class's Token overloads, without checking UseTransactions. Table names, column lists and
    ''' clause fragments from callers go into the statement as written.
    ''' </summary>
    <Serializable()> Public Class ListEdit
        Inherits DataServices
#Region "   Class Member Declarations"

#End Region
#Region "   Class Property Declarations"

#End Region
#Region "    Class Method Declarations"
        ''' <summary>
        ''' Builds a SELECT over TableName; empty Columns selects every column. ShowDeleted adds a
        ''' WHERE that keeps rows whose strDelete is set and not READONLY, and Additional is
        ''' appended after a space. A single space in OrderBy omits ORDER BY; otherwise strDelete
        ''' ASC leads unless OrderOnly is set. Example: OrderBy "Name" gives "ORDER BY strDelete
        ''' ASC,Name", or "ORDER BY Name" with OrderOnly True.
        ''' </summary>
        Public Function GetTable(ByRef TableName As String, Optional ByVal Columns As String = "", Optional ByVal ShowDeleted As Boolean = False, Optional ByVal Additional As String = "", Optional ByVal OrderBy As String = "", Optional ByVal OrderOnly As Boolean = False) As DataSet
            Dim objDataSet As DataSet = Nothing

            Try
                Dim strSql As String
                If Columns = "" Then
                    strSql = "SELECT * FROM " & TableName
                Else
                    strSql = "SELECT " & Columns & " FROM " & TableName
                End If

                If ShowDeleted = True Then
                    strSql &= " WHERE strDelete IS NOT NULL AND strDelete <> 'READONLY'"
                End If
                If Additional <> "" Then
                    strSql &= " " & Additional
                End If
                If OrderBy <> " " Then
                    If OrderOnly = False Then
                        If OrderBy = "" Then
                            strSql &= " ORDER BY strDelete ASC"
                        Else
                            strSql &= " ORDER BY strDelete ASC," & OrderBy
                        End If
                    Else
                        strSql &= " ORDER BY " & OrderBy
                    End If
                End If
                ' The table in the returned DataSet is named Table.
                objDataSet = GetDataSet(Token, CommandType.Text, strSql, Nothing, "Table")

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Reads the T_EditFields rows for one field of one edit table. EditTables_ID is looked up
        ''' in T_EditTables by table name and, when TableFilter is not empty, also by TableFilter.
        ''' Each of the three values passes through PrepareStringForSP before being joined into the
        ''' text.
        ''' </summary>
        Public Function GetEditField(ByRef TableName As String, ByRef FieldName As String, ByRef TableFilter As String) As DataSet
            Dim objDataSet As DataSet = Nothing

            Try
                Dim strSql As String
                If TableFilter = "" Then
                    strSql = "Select * from T_EditFields where FieldName = " & Spotlight.Data.SQLFunctions.PrepareStringForSP(FieldName) & " And EditTables_ID = (Select EditTables_ID from T_EditTables where tablename = " & Spotlight.Data.SQLFunctions.PrepareStringForSP(TableName) & ")"
                Else
                    strSql = "Select * from T_EditFields where FieldName = " & Spotlight.Data.SQLFunctions.PrepareStringForSP(FieldName) & "And EditTables_ID = (Select EditTables_ID from T_EditTables where tablename = " & Spotlight.Data.SQLFunctions.PrepareStringForSP(TableName) & " AND TableFilter = " & Spotlight.Data.SQLFunctions.PrepareStringForSP(TableFilter) & ")"
                End If

                objDataSet = GetDataSet(Token, CommandType.Text, strSql, Nothing, "EditField")

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objDataSet
        End Function
        ''' <summary>
        ''' Runs one INSERT of SQLval into the SQLfld columns. With Identity set, IDENTITY_INSERT is
        ''' switched on before the insert and switched off after it, unless Check is set, in which
        ''' case it is left on.
        ''' </summary>
        Public Function CreateRecord(ByRef TableName As String, Optional ByVal Check As Boolean = False, Optional ByVal Identity As Boolean = False, Optional ByVal SQLfld As String = "", Optional ByVal SQLval As String = "") As Boolean
            Dim blnRetVal As Boolean = False

            Try
                Dim strSql As String

                ' When Identity is False, strSql is still Nothing here, and &= on Nothing yields
                ' just the INSERT text.
                If Identity = True Then
                    strSql = "SET IDENTITY_INSERT " & TableName & " ON "
                End If

                strSql &= "INSERT INTO " & TableName & " (" & SQLfld & ") VALUES (" & SQLval & ")"

                If Identity = True And Check = False Then
                    strSql &= " SET IDENTITY_INSERT " & TableName & " OFF"
                End If

                blnRetVal = UpdateData(Token, CommandType.Text, strSql, Nothing)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnRetVal
        End Function
        ''' <summary>
        ''' Wraps an UPDATE in the same identity handling as CreateRecord, but builds the UPDATE
        ''' only when Update is True. Otherwise only the IDENTITY_INSERT statements, if any, are
        ''' sent.
        ''' </summary>
        Public Function UpdateRecord(ByVal TableName As String, Optional ByVal Check As Boolean = False, Optional ByVal Identity As Boolean = False, Optional ByVal Update As Boolean = False, Optional ByVal SQLfld As String = "", Optional ByVal SQLval As String = "", Optional ByVal ColumnName As String = "", Optional ByVal ColumnValue As String = "") As Boolean
            Dim blnRetVal As Boolean = False

            Try
                Dim strSql As String

                If Identity = True Then
                    strSql = "SET IDENTITY_INSERT " & TableName & " ON "
                End If

                If Update = True Then
                    ' A numeric ColumnValue, or one starting with a quote, is placed as written:
                    ' "42" with ColumnName ID gives "WHERE ID = 42". Anything else, such as abc,
                    ' goes through PrepareStringForSP first.
                    If IsNumeric(ColumnValue) Or Left(ColumnValue, 1) = "'" Then
                        strSql &= "UPDATE " & TableName & " SET " & SQLfld & " WHERE " & ColumnName & " = " & ColumnValue
                    Else
                        strSql &= "UPDATE " & TableName & " SET " & SQLfld & " WHERE " & ColumnName & " = " & Spotlight.Data.SQLFunctions.PrepareStringForSP(ColumnValue)
                    End If
                End If

                If Identity = True And Check = False Then
                    strSql &= " SET IDENTITY_INSERT " & TableName & " OFF"
                End If

                blnRetVal = UpdateData(Token, CommandType.Text, strSql, Nothing)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnRetVal
        End Function
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, LogTrace)
        End Sub

#End Region

#Region "    Class New and Dispose Methods"

#End Region
    End Class

End Namespace
