Imports System.IO
Imports Convertir_BBDD_Cobros_Milenio_a_ASCII

' Windows Forms under Mono takes one thread at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class JobsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own random temporary
    ''' folder, which Dispose deletes recursively.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The tests work on a copy of the shared database, so the .txt, .log and .ldb files named
    ''' beside it land in the temporary folder.
    ''' </summary>
    Private ReadOnly mdb As String = Path.Combine(folder, "librados.mdb")
    Private ReadOnly form As New frmEntrada
    ''' <summary>
    ''' The timer increments this once for each extra form it closes, so the tests read it as the
    ''' number of messages the form showed.
    ''' </summary>
    Private messagesClosed As Integer
    ''' <summary>
    ''' Tick is handled through WithEvents and fires every 200 ms on the form's thread, including
    ''' while a modal message box is pumping messages.
    ''' </summary>
    Private WithEvents closer As New Timer With {.Interval = 200}

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' This climbs five folders up from the test binaries to reach the shared database.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "shared", "librados.mdb"), mdb)
        ' The form is shown and the timer started before opening the file, so any message raised
        ' while opening is closed and counted rather than blocking the test.
        form.Show()
        closer.Start()
        Choose(mdb)
    End Sub

    ' What Image1_Click does once the dialog has given the file.
    Private Sub Choose(file As String)
        form.NombreBaseDatos = file
        form.CadenaConexion = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & file & ";Persist Security Info=False;Jet OLEDB:Database Password=DATABASE_PASSWORD"
        ' Output and log take the chosen file's name with another extension, which is how the
        ' export tests find them and block them.
        form.sFilOut = Path.ChangeExtension(file, "txt")
        form.sFilLog = Path.ChangeExtension(file, "log")
        form.ConectarBD()
        form.siAbierta = Path.ChangeExtension(file, "ldb")
        form.abrirTabla()
    End Sub

    ' Closes each message box, a form of its own under Mono, and counts it.
    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs) Handles closer.Tick
        ' ToList takes a snapshot because closing a form removes it from Application.OpenForms
        ' during the loop; any open form other than the main one counts as a message.
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o IsNot form).ToList()
            messagesClosed += 1
            box.Close()
        Next
    End Sub

    Private ReadOnly Property List As ListView
        Get
            ' Lookup is by name among the form's direct controls.
            Return CType(form.Controls("ListView1"), ListView)
        End Get
    End Property

    <Fact>
    Public Sub OpenListsEachRowWithItsFlagsAndMarks()
        Assert.Equal(0, messagesClosed)
        Dim rows = List.Items.Cast(Of ListViewItem)().ToList()
        ' Column 11 shows the flags in order: reference, name, account and, eighth, postal code.
        ' For example, "10000001" flags the reference and the postal code.
        Assert.Equal({"00000000", "00000000", "01000000", "00100000", "10000001", "00000000"}, rows.Select(Function(r) r.SubItems(11).Text))
        Assert.Equal({"R0001", "2100-0418-45-0200051332"}, {rows(0).SubItems(2).Text, rows(0).SubItems(5).Text})
        Assert.Equal("---", rows(1).SubItems(5).Text)
        Assert.Equal({Color.Green, Color.Red}, {rows(0).SubItems(1).BackColor, rows(2).SubItems(1).BackColor})
        ' Yellow falls on the cell of the flagged field: the name for row 2, the account for row
        ' 3, and the reference and postal code for row 4.
        Assert.Equal({Color.White, Color.Yellow, Color.Yellow, Color.Yellow, Color.Yellow},
                     {rows(0).SubItems(3).BackColor, rows(2).SubItems(3).BackColor, rows(3).SubItems(5).BackColor,
                      rows(4).SubItems(2).BackColor, rows(4).SubItems(9).BackColor})
    End Sub

    <Fact>
    Public Sub OpeningAFileThatIsNotADatabaseReportsIt()
        Dim notADatabase = Path.Combine(folder, "roto.mdb")
        File.WriteAllText(notADatabase, "no es una base de datos")
        Choose(notADatabase)
        ' The test expects exactly two messages when opening a text file that is not a Jet
        ' database.
        Assert.Equal(2, messagesClosed)
    End Sub

    Private Sub Export()
        ' PerformClick runs the export handler synchronously.
        CType(form.Controls("Button1"), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub ExportWritesValidRowsToTxtAndInvalidOnesWithReasonsToLog()
        Export()
        Assert.Equal(1, messagesClosed)

        Dim txt = File.ReadAllLines(form.sFilOut, Text.Encoding.Default)
        Assert.Equal(5, txt.Length)
        Assert.StartsWith("Referencia   Nombre del Cliente", txt(0))
        Assert.StartsWith("------------ ----", txt(1))
        ' Only the rows whose flags are all zero (rows 0, 1 and 5) reach the .txt, after its two
        ' header lines.
        Assert.Equal({"R0001", "R0002", "R0006"}, txt.Skip(2).Select(Function(l) l.Substring(0, 12).Trim()))
        Assert.All(txt.Skip(2), Sub(l) Assert.Equal(735, l.Length))
        ' The account appears at offset 95, split into its four parts with padding.
        Assert.Equal("2100    0418    45 0200051332       ", txt(2).Substring(95, 36))
        Assert.Equal("CONSTRUCCIONES Y REFORMAS DEL MEDITERRAN ", txt(4).Substring(13, 41))

        Dim log = File.ReadAllLines(form.sFilLog, Text.Encoding.Default)
        ' Each rejected row appears as its 735-character record followed by its reasons. The row
        ' with flags "10000001" has no reference, so its record trims to "".
        Assert.Equal({"R0003", "No existe NOMBRE LIBRADO", "R0004", "Datos de la CUENTA erroneos", "",
                      "No existe la REFERENCIA", "Datos del CODIGO POSTAL erroneos"},
                     log.Skip(2).Select(Function(l) If(l.Length = 735, l.Substring(0, 12).Trim(), l)))
    End Sub

    ' A folder in the place of the .txt or the .log keeps it from being opened.
    <Theory>
    <InlineData("txt")>
    <InlineData("log")>
    Public Sub ExportReportsAFileItCannotOpenAndCanBeRunAgain(extension As String)
        Dim blocked = Path.ChangeExtension(mdb, extension)
        Directory.CreateDirectory(blocked)
        Export()
        ' A folder with the output's name makes opening it fail, and that failure is reported in
        ' one message.
        Assert.Equal(1, messagesClosed)

        Directory.Delete(blocked)
        Export()
        Assert.Equal(2, messagesClosed)
        ' The second export succeeds once the folder is gone, showing that the earlier failure
        ' left nothing that prevents a rerun.
        Assert.Equal(5, File.ReadAllLines(form.sFilOut).Length)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer is disposed before the form, so no tick runs against a disposed form.
        closer.Dispose()
        form.Dispose()
        Directory.Delete(folder, True)
    End Sub
End Class
