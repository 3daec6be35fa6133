' Stand-in for the OLE DB text driver (Microsoft.ACE.OLEDB, Extended Properties "Text"): the ACE
' provider is Windows-only and Mono does not implement System.Data.OleDb. This namespace sits in the
' global namespace, so Form1's OleDb.OleDbConnection, OleDbCommand and OleDbDataAdapter bind to it.
' It reads "SELECT [TOP n] * FROM [file]" from the Data Source folder: a comma-separated UTF-8 file
' with quoted fields, every line data (HDR=No), all columns text, an empty field DBNull. The file's
' section of schema.ini names column n with "Coln=Name", counted from 1; the others are F1, F2, ...
Imports System.Data
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.FileIO

Namespace OleDb
    Public Class OleDbConnection
        Implements IDisposable
        Friend ReadOnly Folder As String

        Public Sub New(ByVal ConnectionString As String)
            Folder = New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}("Data Source")
        End Sub

        Public Sub Open()
            If Not IO.Directory.Exists(Folder) Then Throw New IO.DirectoryNotFoundException(Folder)
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable
        Friend ReadOnly CommandText As String
        Friend ReadOnly Connection As OleDbConnection

        Public Sub New(ByVal CommandText As String, ByVal Connection As OleDbConnection)
            Me.CommandText = CommandText
            Me.Connection = Connection
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable
        Private ReadOnly Command As OleDbCommand

        Public Sub New(ByVal Command As OleDbCommand)
            Me.Command = Command
        End Sub

        Public Function Fill(ByVal Tabela As DataTable) As Integer
            Dim polecenie = Regex.Match(Command.CommandText, "^\s*SELECT\s+(?:TOP\s+(\d+)\s+)?\*\s+FROM\s+\[(.+)\]\s*$", RegexOptions.IgnoreCase)
            If Not polecenie.Success Then Throw New NotSupportedException(Command.CommandText)
            Dim plik = polecenie.Groups(2).Value
            Dim limit = If(polecenie.Groups(1).Success, CInt(polecenie.Groups(1).Value), Integer.MaxValue)
            Dim nazwy As New Dictionary(Of Integer, String)
            Dim schema = IO.Path.Combine(Command.Connection.Folder, "schema.ini")
            If IO.File.Exists(schema) Then
                Dim sekcja = ""
                For Each linia In IO.File.ReadAllLines(schema)
                    If linia.StartsWith("[") Then sekcja = linia.Trim("["c, "]"c)
                    Dim kolumna = Regex.Match(linia, "^Col(\d+)=(\S+)", RegexOptions.IgnoreCase)
                    If kolumna.Success AndAlso sekcja.Equals(plik, StringComparison.OrdinalIgnoreCase) Then nazwy(CInt(kolumna.Groups(1).Value)) = kolumna.Groups(2).Value
                Next
            End If
            Using csv As New TextFieldParser(IO.Path.Combine(Command.Connection.Folder, plik), Text.Encoding.UTF8) With {.HasFieldsEnclosedInQuotes = True}
                csv.SetDelimiters(",")
                Do While Tabela.Rows.Count < limit AndAlso Not csv.EndOfData
                    Dim pola = csv.ReadFields
                    For n = Tabela.Columns.Count + 1 To pola.Length
                        Tabela.Columns.Add(If(nazwy.ContainsKey(n), nazwy(n), "F" & n))
                    Next
                    Tabela.Rows.Add(pola.Select(Function(pole) If(pole = "", DBNull.Value, CObj(pole))).ToArray)
                Loop
            End Using
            Return Tabela.Rows.Count
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
