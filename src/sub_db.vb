' Wraps OLE DB access to a database in shared methods that insert, update, read, count, list and
' delete rows by building SQL text from a table name, column lists, values and filter strings.
' Every method takes both a connection string and an optional open OleDbConnection. When the
' connection is Nothing, the method opens its own from the string and closes it before returning.
' Otherwise the caller's connection is used and left open. Failures are caught inside each method
' and reported with MsgBox instead of being thrown, so callers get a default result such as 0, an
' empty list or Nothing.
Option Strict Off
Option Explicit On 
Imports System.Data.OleDb
Imports System.Text
Public Class sub_db

    ''' <summary>
    ''' Builds one INSERT whose column list and value list both start at index 1 of Campi and
    ''' Valori, so element 0 of each is skipped and the two lists must line up by index. For
    ''' example, Campi {"ID","Nome","Eta"} with Valori {0,"O'Hara","5"} gives Insert into t (nome ,
    ''' eta) VALUES ('O''Hara' , '5'); every value is written as a quoted string with its single
    ''' quotes doubled. Returns the new identity when risposta is True, otherwise 0.
    ''' </summary>
    Public Shared Function Rec_Add(ByVal conn As String, ByVal Campi As ArrayList, ByVal Valori As ArrayList, ByVal tabella As String, ByVal risposta As Boolean, ByVal ogg_ole As OleDbConnection) As Integer
        Try
            Dim res_Add, i As Integer
            Dim chiusura As Boolean = False
            Dim scrivilo As OleDbCommand
            Dim sql As StringBuilder
            Dim leCommand As OleDbCommand
            res_Add = 0
            sql = New System.Text.StringBuilder
            sql.Append("Insert into " & tabella & " (")
            For i = 1 To Campi.Count - 1
                If i > 1 Then
                    sql.Append(" , " & LCase(Campi(i)))
                Else
                    sql.Append(LCase(Campi(i)))
                End If
            Next

            sql.Append(") VALUES (")
            For i = 1 To Campi.Count - 1
                If i > 1 Then
                    sql.Append(" , '" & Replace(Valori(i), "'", "''") & "'")
                Else
                    sql.Append("'" & Replace(Valori(i), "'", "''") & "'")
                End If
            Next
            sql.Append(");")
            If IsNothing(ogg_ole) Then
                ogg_ole = New OleDbConnection(conn)
                ogg_ole.Open()
                chiusura = True
            End If
            scrivilo = New OleDbCommand(sql.ToString, ogg_ole)
            Try
                scrivilo.ExecuteNonQuery()
                If risposta = True Then
                    ' @@IDENTITY is read on the same connection that ran the INSERT, because the
                    ' value is tracked per connection; on another connection it would not reflect
                    ' this insert.
                    leCommand = New OleDbCommand("SELECT @@IDENTITY", ogg_ole)
                    res_Add = CInt(leCommand.ExecuteScalar)
                End If

            Catch myException As System.Exception
                ' A failure in the insert or the identity read is shown here and res_Add stays 0,
                ' so the caller receives 0 rather than an exception.
                MsgBox(myException.Message)
            Finally
                ' Only a connection this call opened is closed; a connection passed in by the
                ' caller stays open for its further calls.
                If chiusura = True Then ogg_ole.Close()
            End Try
            Rec_Add = res_Add
        Catch myException2 As System.Exception
            MsgBox("Errore - RecAdd, premere ok, segnalare anomalie")
        End Try
    End Function
    ''' <summary>
    ''' Campi and Valori are not read here; the whole SET clause comes from query exactly as the
    ''' caller wrote it. For example, query "a = 'x', b = 'y'" with id 4 gives UPDATE tabella SET a
    ''' = 'x', b = 'y' WHERE id = 4, so any quoting of values inside query is the caller's job.
    ''' </summary>
    Public Shared Sub Rec_Mod_funz_html(ByVal conn As String, ByVal Campi As ArrayList, ByVal Valori As ArrayList, ByVal tabella As String, ByVal id As Integer, ByVal ogg_ole As OleDbConnection, ByVal query As String)
        Try
            Dim chiusura As Boolean = False
            Dim scrivilo As OleDbCommand
            Dim sql As StringBuilder
            If IsNothing(ogg_ole) Then
                ogg_ole = New OleDbConnection(conn)
                ogg_ole.Open()
                chiusura = True
            End If
            sql = New System.Text.StringBuilder
            sql.Append("UPDATE " & tabella & " SET ")
            sql.Append(query)

            sql.Append(" WHERE id = " & id)
            scrivilo = New OleDbCommand(sql.ToString, ogg_ole)
            scrivilo.ExecuteNonQuery()
            If chiusura = True Then ogg_ole.Close()
        Catch myException As System.Exception
            MsgBox("Errore - Rec_Mod_funz_html, premere ok, segnalare anomalie")

        End Try
    End Sub
    ''' <summary>
    ''' Updates the row with the given id by one of two paths, chosen by table name. On an error,
    ''' the connection is closed if this call opened it, and a message is shown.
    ''' </summary>
    Public Shared Sub Rec_Mod(ByVal conn As String, ByVal Campi As ArrayList, ByVal Valori As ArrayList, ByVal tabella As String, ByVal id As Integer, ByVal ogg_ole As OleDbConnection)
        Dim chiusura As Boolean = False
        Try
            Dim i As Integer
            Dim scrivilo As OleDbCommand
            Dim sql As StringBuilder

            If IsNothing(ogg_ole) Then
                ogg_ole = New OleDbConnection(conn)
                ogg_ole.Open()
                chiusura = True
            End If
            ' For db_aspetto, the row is loaded into a DataSet and saved through an
            ' OleDbCommandBuilder, which generates the UPDATE from the select. Values therefore
            ' keep their own types instead of being quoted as text. The builder needs a primary
            ' key in the table to produce that update.
            If tabella = "db_aspetto" Then
                ';Fill the DataSet.
                Dim ds As New DataSet
                Dim adapter As New OleDbDataAdapter("SELECT * FROM " & tabella & " WHERE id = " & id, ogg_ole)
                Dim builder As New OleDbCommandBuilder(adapter)
                adapter.Fill(ds, tabella)
                If ds.Tables(0).Rows.Count > 0 Then
                    ' This loop starts at index 0, unlike the SQL path below, so element 0 of
                    ' Campi and Valori is written here too. Only the first returned row changes,
                    ' and nothing is written if no row has that id.
                    For i = 0 To Campi.Count - 1
                        ds.Tables(0).Rows(0).Item(LCase(Campi(i))) = Valori(i)
                    Next
                    Try
                        adapter.Update(ds, tabella)
                    Catch ex As Exception
                        ' Rethrowing sends an update failure to the outer handler, which closes
                        ' the connection and shows the message.
                        Throw
                    End Try
                End If
            Else
                sql = New System.Text.StringBuilder
                sql.Append("UPDATE " & tabella & " SET ")
                ' Starts at index 1, as Rec_Add does, skipping element 0, and quotes every value
                ' as text. For example, Campi {"ID","Nome"} with Valori {7,"abc"} and id 7 gives
                ' UPDATE t SET nome = 'abc' WHERE id = 7.
                For i = 1 To Campi.Count - 1
                    If i > 1 Then sql.Append(" , ")
                    sql.Append(LCase(Campi(i)) & " = '" & Replace(Valori(i), "'", "''") & "'")
                Next
                sql.Append(" WHERE id = " & id)
                scrivilo = New OleDbCommand(sql.ToString, ogg_ole)
                scrivilo.ExecuteNonQuery()
            End If

            If chiusura = True Then ogg_ole.Close()
        Catch myException As System.Exception
            If chiusura = True Then ogg_ole.Close()
            MsgBox("Errore - Rec_Mod, premere ok, segnalare anomalie")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the row with the given id and returns its values in the order of Campi, starting at
    ''' index 0, as raw database values, with DBNull for empty fields. Returns an empty list when no
    ''' row matches or on error, so callers must check Count before indexing.
    ''' </summary>
    Public Shared Function Rec_Find(ByVal conn As String, ByVal Campi As ArrayList, ByVal tabella As String, ByVal id As Integer, ByVal ogg_ole As OleDbConnection) As ArrayList
        Dim chiusura As Boolean = False
        Dim leggi As OleDbDataReader = Nothing
        Try
            Dim i As Integer

            Dim risultato As New ArrayList
            Dim leggilo As OleDbCommand
            If IsNothing(ogg_ole) Then
                ogg_ole = New OleDbConnection(conn)
                ogg_ole.Open()
                chiusura = True
            End If
            leggilo = New OleDbCommand("SELECT * FROM " & tabella & " WHERE id = " & id, ogg_ole)
            leggi = leggilo.ExecuteReader(CommandBehavior.SingleResult)
            'LEGGE QUEL RECORD E PIAZZA I DATI NELL'ARRAY DI RITORNO
            If leggi.Read Then
                For i = 0 To Campi.Count - 1
                    risultato.Add(leggi.Item(LCase(Campi(i))))
                Next
            End If
            leggi.Close()
            If chiusura = True Then ogg_ole.Close()
            Rec_Find = risultato
        Catch myException As System.Exception
            ' What the failed read holds open is closed, so the file is not left locked.
            If Not IsNothing(leggi) Then leggi.Close()
            If chiusura = True Then ogg_ole.Close()
            MsgBox("Errore - Rec_Find, premere ok, segnalare anomalie")
            Rec_Find = New ArrayList
        End Try
    End Function
    ''' <summary>
    ''' Works like Rec_Find, but the row is chosen by filtro, which is appended after the table
    ''' name. filtro must therefore carry its own WHERE or ORDER BY keyword, or be empty. Only the
    ''' first returned row is read, so an ORDER BY in filtro decides which row that is.
    ''' </summary>
    Public Shared Function Rec_FindFirst(ByVal conn As String, ByVal Campi As ArrayList, ByVal tabella As String, ByVal filtro As String, ByVal ogg_ole As OleDbConnection) As ArrayList
        Dim chiusura As Boolean = False
        Dim leggi As OleDbDataReader = Nothing
        Try
            Dim i As Integer
            Dim risultato As New ArrayList
            Dim leggilo As OleDbCommand
            If IsNothing(ogg_ole) Then
                ogg_ole = New OleDbConnection(conn)
                ogg_ole.Open()
                chiusura = True
            End If
            leggilo = New OleDbCommand("SELECT * FROM " & tabella & " " & filtro, ogg_ole)
            leggi = leggilo.ExecuteReader(CommandBehavior.SingleResult)
            'LEGGE QUEL RECORD E PIAZZA I DATI NELL'ARRAY DI RITORNO
            If leggi.Read Then
                For i = 0 To Campi.Count - 1
                    risultato.Add(leggi.Item(LCase(Campi(i))))
                Next
            End If
            leggi.Close()
            If chiusura = True Then ogg_ole.Close()
            Rec_FindFirst = risultato
        Catch myException As System.Exception
            ' What the failed read holds open is closed, so the file is not left locked.
            If Not IsNothing(leggi) Then leggi.Close()
            If chiusura = True Then ogg_ole.Close()
            MsgBox("Errore - Rec_FindFirst, premere ok, segnalare anomalie")
            Rec_FindFirst = New ArrayList
        End Try
    End Function
    ''' <summary>
    ''' Deletes the row with the given id through a DataSet and a DELETE generated by
    ''' OleDbCommandBuilder; an id with no matching row changes nothing.
    ''' </summary>
    Public Shared Sub Rec_Delete(ByVal conn As String, ByVal tabella As String, ByVal id As Integer, ByVal ogg_ole As OleDbConnection)
        Try
            Dim chiusura As Boolean = False
            If IsNothing(ogg_ole) Then
                ogg_ole = New OleDbConnection(conn)
                ogg_ole.Open()
                chiusura = True
            End If
            ';Fill the DataSet.
            Dim ds As New DataSet
            Dim adapter As New OleDbDataAdapter("SELECT * FROM " & tabella & " WHERE id = " & id, ogg_ole)
            Dim builder As New OleDbCommandBuilder(adapter)

            ' Fill and Update are both called without a table name, so both use the default table
            ' mapping and stay paired; naming the table in only one of them would make Update fail
            ' to find its table.
            adapter.Fill(ds)
            If ds.Tables(0).Rows.Count > 0 Then
                ' Delete only marks the row; the database row is removed when adapter.Update sends
                ' the generated DELETE.
                ds.Tables(0).Rows(0).Delete()
                adapter.Update(ds)


            End If
            If chiusura = True Then ogg_ole.Close()
        Catch myException As System.Exception
            MsgBox("Rec Delete, premere ok, segnalare anomalie")
        End Try
    End Sub
    ''' <summary>
    ''' Counts matching rows by loading all of them into a DataSet and taking the row count, so the
    ''' work grows with the size of the result. filtro follows the table name, as in Rec_FindFirst.
    ''' On error the function returns 0, the Integer default.
    ''' </summary>
    Public Shared Function Rec_Num(ByVal conn As String, ByVal tabella As String, ByVal filtro As String, ByVal ogg_ole As OleDbConnection) As Integer
        Try
            Dim result As Integer = 0
            Dim chiusura As Boolean = False
            If IsNothing(ogg_ole) Then
                ogg_ole = New OleDbConnection(conn)
                ogg_ole.Open()
                chiusura = True
            End If
            ';Fill the DataSet.
            Dim ds As New DataSet
            Dim adapter As New OleDbDataAdapter("SELECT * FROM " & tabella & " " & filtro, ogg_ole)
            Dim builder As New OleDbCommandBuilder(adapter)

            adapter.Fill(ds)
            result = ds.Tables(0).Rows.Count
            If chiusura = True Then ogg_ole.Close()
            Rec_Num = result
        Catch myException As System.Exception
            MsgBox("Rec Num, premere ok, segnalare anomalie")
        End Try
    End Function
    ''' <summary>
    ''' Returns the id column of each row matching Filtro as an array of strings, so the table must
    ''' have a column named id. On error it returns Nothing, because the result is never assigned.
    ''' </summary>
    Public Shared Function Rec_Array(ByVal conn As String, ByVal tabella As String, ByVal Filtro As String, ByVal ogg_ole As OleDbConnection) As Array
        Try
            Dim result As String = ""
            Dim chiusura As Boolean = False
            If IsNothing(ogg_ole) Then
                ogg_ole = New OleDbConnection(conn)
                ogg_ole.Open()
                chiusura = True
            End If
            Dim scrivilo As OleDbCommand
            Dim leggi As OleDbDataReader
            scrivilo = New OleDbCommand("SELECT * FROM " & tabella & " " & Filtro, ogg_ole)
            leggi = scrivilo.ExecuteReader(CommandBehavior.SingleResult)
            While (leggi.Read())
                ' Each id is followed by the separator, so the string ends with it: ids 3 and 7
                ' give "3[*]7[*]".
                result = result & (leggi.Item("id") & "[*]")
            End While
            leggi.Close()
            If chiusura = True Then ogg_ole.Close()
            ' Splitting that string leaves a trailing empty element, for example {"3","7",""}; the
            ' last element is not an id.
            Rec_Array = Split(result, "[*]")
        Catch myException As System.Exception
            MsgBox("Rec array, premere ok, segnalare anomalie")
        End Try
    End Function

    ''' <summary>
    ''' Despite the parameter name, where holds the entire SELECT statement, not just a condition.
    ''' Its rows are added to the caller's DataSet under the default table name, appending to that
    ''' table if it already exists.
    ''' </summary>
    Public Shared Sub Ricerca(ByVal conn As String, ByVal ds As DataSet, ByVal where As String, ByVal ogg_ole As OleDbConnection)
        Try
            Dim chiusura As Boolean = False
            If IsNothing(ogg_ole) Then
                ogg_ole = New OleDbConnection(conn)
                ogg_ole.Open()
                chiusura = True
            End If
            Dim adapter As New OleDbDataAdapter(where, ogg_ole)
            adapter.Fill(ds)
            If chiusura = True Then ogg_ole.Close()
        Catch myException As System.Exception
            MsgBox("Rec Ricerca, premere ok, segnalare anomalie")
        End Try

    End Sub

End Class
