Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.IO
Imports DatabaseHealthComponents

''' <summary>
''' Compresses the images kept in a binary column of one table: each value that is a picture
''' (JPG, PNG, BMP, ...) is saved again as a JPG of the chosen quality and written back when that
''' is smaller. Rows are found again by the table's one-column primary key. Values that are no
''' picture (a PDF) are left as they are.
''' </summary>
Public Class ImageCompressor

    ''' <summary>
    ''' The table as the reports list it, "[schema].[table]".
    ''' </summary>
    Public table As String
    ''' <summary>
    ''' Must be set, together with table, before the form loads, because both the column list and
    ''' the compression build their connection strings from it.
    ''' </summary>
    Public database As Database

    Private Sub ImageCompressor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TableLabel.Text = table
        ColumnComboBox.Items.Clear()
        ResultLabel.Text = ""
        ' "[dbo].[Photos]" gives schema "dbo" and table "Photos".
        Dim names() As String = Split(table, "].[")
        ' With pooling off, each connection opened here is a separate physical connection. The
        ' Finally below closes it.
        Dim connection As New SqlConnection(database.getFullDataSourceString() & ";Pooling=false;")
        Try
            connection.Open()
            Dim command As New SqlCommand(My.Resources.tsqlColumnInfo, connection)
            ' The last part of the split is the table and the first is the schema, with the outer
            ' brackets stripped. If table has no "].[", both parameters get the same name.
            command.Parameters.Add("@tableName", SqlDbType.VarChar).Value = names(names.Length - 1).Replace("]", "").Replace("[", "")
            command.Parameters.Add("@schema", SqlDbType.VarChar).Value = names(0).Replace("]", "").Replace("[", "")
            Dim reader As SqlDataReader = command.ExecuteReader()
            While reader.Read()
                ' The result is read by position: column 2 is taken as the type name and column 1
                ' as the column name. Only varbinary(...) and image columns are offered.
                If reader(2).ToString().StartsWith("varbinary") OrElse reader(2).ToString() = "image" Then
                    ColumnComboBox.Items.Add(reader(1).ToString())
                End If
            End While
            reader.Close()
        Catch ex As SqlException
            ' Only a SqlException is caught here, and only its first error message is shown.
            ResultLabel.Text = ex.Errors(0).Message
        Finally
            connection.Close()
        End Try
        If ColumnComboBox.Items.Count > 0 Then
            ColumnComboBox.SelectedIndex = 0
        Else
            CompressButton.Enabled = False
            ' A message left by the catch above is kept instead of being replaced.
            If ResultLabel.Text.Length = 0 Then ResultLabel.Text = "This table has no binary columns."
        End If
    End Sub

    Private Sub CompressButton_Click(sender As Object, e As EventArgs) Handles CompressButton.Click
        ' A closing bracket in the name is doubled, so "a]b" becomes "[a]]b]".
        Dim column As String = "[" & ColumnComboBox.Text.Replace("]", "]]") & "]"
        Dim jpeg As ImageCodecInfo = ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = ImageFormat.Jpeg.Guid)
        Dim quality As New EncoderParameters(1)
        ' The quality from the up-down control is passed as a Long, the value type this encoder
        ' parameter is given.
        quality.Param(0) = New EncoderParameter(Encoder.Quality, CLng(QualityUpDown.Value))

        Dim images As Integer = 0, compressed As Integer = 0
        Dim saved As Long = 0
        ' Rows are read on one connection and updated on the other. A connection with an open
        ' SqlDataReader cannot run another command unless MARS is on.
        Dim reading As New SqlConnection(database.getFullDataSourceString() & ";Pooling=false;")
        Dim writing As New SqlConnection(database.getFullDataSourceString() & ";Pooling=false;")
        Try
            reading.Open()
            writing.Open()

            ' OBJECT_ID resolves the bracketed name in the connected database. A table with no
            ' primary key returns no rows, and a composite key returns one row per column.
            Dim keyCommand As New SqlCommand("SELECT c.name FROM sys.indexes AS i INNER JOIN sys.index_columns AS ic ON ic.object_id = i.object_id AND ic.index_id = i.index_id INNER JOIN sys.columns AS c ON c.object_id = ic.object_id AND c.column_id = ic.column_id WHERE i.object_id = OBJECT_ID(@table) AND i.is_primary_key = 1; -- DatabaseHealth", reading)
            keyCommand.Parameters.Add("@table", SqlDbType.NVarChar, 300).Value = table
            Dim keys As New List(Of String)
            Dim keyReader As SqlDataReader = keyCommand.ExecuteReader()
            While keyReader.Read()
                keys.Add(keyReader(0).ToString())
            End While
            keyReader.Close()
            ' Exit Sub still runs the Finally, so both connections are closed.
            If keys.Count <> 1 Then
                ResultLabel.Text = "The Image Compressor needs a primary key of one column on " & table & "."
                Exit Sub
            End If
            Dim key As String = "[" & keys(0).Replace("]", "]]") & "]"

            ' table is used as given, already bracketed, while key and column were quoted above.
            ' NULL values are never read.
            Dim reader As SqlDataReader = New SqlCommand("SELECT " & key & ", " & column & " FROM " & table & " WHERE " & column & " IS NOT NULL; -- DatabaseHealth", reading).ExecuteReader()
            While reader.Read()
                ' The value is converted to a byte array by late binding.
                Dim original() As Byte = reader(1)
                Dim smaller() As Byte
                Try
                    Using picture As Image = Image.FromStream(New MemoryStream(original)), output As New MemoryStream()
                        picture.Save(output, jpeg, quality)
                        smaller = output.ToArray()
                    End Using
                Catch ex As Exception
                    ' Not a picture (GDI+ throws ArgumentException, Mono's may throw others).
                    Continue While
                End Try
                images += 1
                ' A row is rewritten only when the JPG is smaller. For example, a 500000-byte PNG
                ' that saves as 120000 bytes is written and adds 380000 to saved. A larger result
                ' still counts in images but is not updated.
                If smaller.Length < original.Length Then
                    Dim update As New SqlCommand("UPDATE " & table & " SET " & column & " = @image WHERE " & key & " = @key; -- DatabaseHealth", writing)
                    update.Parameters.Add("@image", SqlDbType.VarBinary, -1).Value = smaller
                    ' The parameter's type is inferred from the key value just read, so it matches
                    ' the key column's type.
                    update.Parameters.AddWithValue("@key", reader(0))
                    update.ExecuteNonQuery()
                    compressed += 1
                    saved += original.Length - smaller.Length
                End If
            End While
            reader.Close()
            ResultLabel.Text = compressed & " of " & images & " images compressed, " & NumberFormatter.BytesAsString(saved) & " saved."
        Catch ex As SqlException
            ' No transaction is opened, so rows updated before an error keep their new values.
            ResultLabel.Text = ex.Errors(0).Message
        Finally
            reading.Close()
            writing.Close()
        End Try
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
