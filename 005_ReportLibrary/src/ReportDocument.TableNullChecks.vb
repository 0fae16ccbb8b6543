' Checks whether DataTable columns hold only empty values, and builds DataTable.Select filter text
' that matches rows whose listed fields are empty. Both functions treat null as empty for any
' type, along with text that trims to '' in String columns and zero in Int16, Int32, Int64, Single
' and Decimal columns. TableColIsNull runs its filters itself, while TableRowIsNullWhere returns
' the expression for the caller.
Option Strict Off
Option Explicit On
Imports KHSharedLibrary
Imports LordeVia
Imports KHPublicLibrary
Imports KHDataLibrary
Imports System
Imports System.Data
Imports System.Drawing.Printing
Imports System.Windows.Forms


Partial Public Class ReportDocument
    Inherits System.Drawing.Printing.PrintDocument

    Public Function TableColIsNull(ByVal tabTemp As DataTable, ByVal intColumn As Integer) As Boolean
        With tabTemp
            ' If no row holds a non-null value, the column is empty whatever its type.
            If .Select(.Columns(intColumn).ColumnName & " is not null").Length = 0 Then
                Return True
            End If
            ' Other types, such as Double or DateTime, count as filled once any non-null value
            ' exists.
            Select Case .Columns(intColumn).DataType.Name
                Case "String"
                    If .Select("Trim(" & .Columns(intColumn).ColumnName & ")<>''").Length = 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Case "Int16", "Int32", "Int64", "Single", "Decimal"
                    If .Select(.Columns(intColumn).ColumnName & "<>0").Length = 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Case Else
                    Return False
            End Select
        End With
    End Function

    Public Function TableRowIsNullWhere(ByVal tabTemp As DataTable, ByVal strFieldsA() As String) As String
        Dim intIndex As Integer
        Dim strResults As String
        ' For Nothing, this returns a condition that no row satisfies; an empty array skips the
        ' loop and returns "".
        If strFieldsA Is Nothing Then
            Return " 1=0 "
        Else
            strResults = ""
            With tabTemp
                For intIndex = 0 To strFieldsA.Length - 1
                    ' Conditions are joined with and, so a row matches only if every field is
                    ' empty. For example, String Name and Int32 Qty give (Name is null or
                    ' Trim(Name) ='') and (Qty is null or Qty =0).
                    strResults = strResults & IIf(Len(strResults) = 0, "", " and ")
                    Select Case .Columns(strFieldsA(intIndex)).DataType.Name
                        Case "String"
                            strResults = strResults & "(" & .Columns(strFieldsA(intIndex)).ColumnName _
                                    & " is null or Trim(" & .Columns(strFieldsA(intIndex)).ColumnName & ") ='')"
                        Case "Int16", "Int32", "Int64", "Single", "Decimal"
                            strResults = strResults & "(" & .Columns(strFieldsA(intIndex)).ColumnName _
                                    & " is null or " & .Columns(strFieldsA(intIndex)).ColumnName & " =0)"
                        Case Else
                            strResults = strResults & "(" & .Columns(strFieldsA(intIndex)).ColumnName _
                                    & " is null)"
                    End Select
                Next intIndex
            End With
            Return strResults
        End If
    End Function

End Class
