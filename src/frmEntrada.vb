' Loads a table from an Access database that the user picks, checks each record, and exports the
' records to a fixed-width text file, with a log for the records that fail. Picking a file builds
' the connection string and the output paths, opens the connection and fills a DataSet.
' cargarDatos then copies each row into shared fields and has controlDatos set error flags in
' sLiBas. It colours each cell from those flags and keeps the flags in a hidden column. The export
' button reads only the list view, so the list must be loaded first. HallarDC computes the account
' check digits that controlDatos compares.
Imports System.Data.OleDb

Public Class frmEntrada

    ''' <summary>
    ''' The connection and DataSet persist between clicks: ConectarBD closes the earlier connection,
    ''' and abrirTabla replaces the DataSet each time a file is chosen.
    ''' </summary>
    Public dbConnection As OleDbConnection
    Public dbDataTable As DataTable
    Public dbDataSet As DataSet
    Public dbDataAdapter As OleDbDataAdapter
    Public ArchivoDatos As String
    ''' <summary>
    ''' The brackets are part of the name. The same string is the DataSet table name, so cargarDatos
    ''' must look it up exactly as written here.
    ''' </summary>
    Public NombreTabla As String = "[Librados( Datos )]"
    Public sSel0 As String = "SELECT * FROM "
    Public NombreBaseDatos As String
    ''' <summary>
    ''' Path of the database's .ldb lock file. ConectarBD only closes the earlier connection when
    ''' this file exists.
    ''' </summary>
    Public siAbierta As String
    Public sFilOut As String
    Public sLinOut As String
    Public sFilLog As String
    Public nCanOut As Integer
    Public nCanLog As Integer
    Public CadenaConexion As String
    ''' <summary>
    ''' Scratch fields for one record at a time. cargarDatos fills them before calling controlDatos,
    ''' which reads them. Button1_Click reuses them to build each padded output line.
    ''' </summary>
    Public refe, nomb, cuen, titu, domi, loca, prov, cpos As String
    Public dDC As String
    ''' <summary>
    ''' Eight-character flag string, with "0" meaning the field is valid. controlDatos sets only
    ''' position 1 (reference), 2 (name), 3 (account) and 8 (postal code) to "1".
    ''' </summary>
    Public sLiBas As String
    Public myimageList1 As New ImageList


   Private Sub Image1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Image1.Click
        CajaComunOpen.Title = "Abrir fichero a filtrar"
        CajaComunOpen.CheckFileExists = True
        CajaComunOpen.CheckPathExists = True
        CajaComunOpen.Filter = "Archivos de texto (*.mdb)|*.mdb|Todos los archivos (*.*)|*.*"
        CajaComunOpen.ShowDialog()
        NombreBaseDatos = CajaComunOpen.FileName
        tbEntrada.Text = NombreBaseDatos
        If Trim(NombreBaseDatos) <> "" Then
            CadenaConexion = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & NombreBaseDatos & ";Persist Security Info=False;Jet OLEDB:Database Password=DATABASE_PASSWORD"
            ' Drops the last three characters and appends a new extension. For example,
            ' C:\d\libr.mdb gives C:\d\libr.txt here, libr.log below and libr.ldb for the lock
            ' file. This assumes a three-letter extension.
            sFilOut = Mid$(NombreBaseDatos, 1, Len(NombreBaseDatos) - 3) & "txt"
            sFilLog = Mid$(NombreBaseDatos, 1, Len(NombreBaseDatos) - 3) & "log"
            ' Set after connecting, so that ConectarBD finds the lock file of the database still open.
            ConectarBD()
            siAbierta = Mid$(NombreBaseDatos, 1, Len(NombreBaseDatos) - 3) & "ldb"
            abrirTabla()
        End If
    End Sub

    Sub cargarDatos()
        Dim rData As DataRow
        Dim fila As ListViewItem
        Dim l As Long
        l = 0
        ListView1.Clear()
        With Me.ListView1
            .View = View.Details
            .FullRowSelect = True
            .GridLines = True
            .LabelEdit = True
            .HideSelection = True
            .Activation = ItemActivation.TwoClick
            .GridLines = True
            .MultiSelect = False
            .ForeColor = Color.Blue
            .BackColor = Color.White
            .Sort()
            .Columns.Clear()
        End With

        ' Column layout that the export depends on: 0 is a hidden item text, 1 is the status
        ' colour, 2 to 9 hold the data, 10 is a hidden row number and 11 holds the hidden flags.
        ' Button1_Click reads these by index.
        Me.ListView1.Columns.Add("", 0, HorizontalAlignment.Center)
        Me.ListView1.Columns.Add(" ", 10, HorizontalAlignment.Center)
        Me.ListView1.Columns.Add("COD-REF", 90, HorizontalAlignment.Left)
        Me.ListView1.Columns.Add("NOMBRE", 150, HorizontalAlignment.Left)
        Me.ListView1.Columns.Add("TIT CTA", 150, HorizontalAlignment.Left)
        Me.ListView1.Columns.Add("CUENTA", 150, HorizontalAlignment.Center)
        Me.ListView1.Columns.Add("DOMICILIO", 150, HorizontalAlignment.Left)
        Me.ListView1.Columns.Add("LOCALIDAD", 110, HorizontalAlignment.Left)
        Me.ListView1.Columns.Add("PROVINCIA", 100, HorizontalAlignment.Left)
        Me.ListView1.Columns.Add("POSTAL", 80, HorizontalAlignment.Center)
        Me.ListView1.Columns.Add("", 0, HorizontalAlignment.Center)
        Me.ListView1.Columns.Add("", 0, HorizontalAlignment.Center)
        Try
            ' Source columns by ordinal: 2 reference, 3 name, 4 address, 5 town, 6 province, 7
            ' postal code, 8 account, 9 account holder. A DBNull value becomes an empty string, so
            ' the checks never see Nothing.
            For Each rData In dbDataSet.Tables(NombreTabla).Rows
                If IsDBNull(rData(2)) Then
                    refe = ""
                Else
                    refe = rData(2)
                End If
                If IsDBNull(rData(3)) Then
                    nomb = ""
                Else
                    nomb = rData(3)
                End If
                If IsDBNull(rData(8)) Then
                    cuen = ""
                Else
                    cuen = rData(8)
                End If
                If IsDBNull(rData(9)) Then
                    titu = ""
                Else
                    titu = rData(9)
                End If
                If IsDBNull(rData(4)) Then
                    domi = ""
                Else
                    domi = rData(4)
                End If
                If IsDBNull(rData(5)) Then
                    loca = ""
                Else
                    loca = rData(5)
                End If
                If IsDBNull(rData(6)) Then
                    prov = ""
                Else
                    prov = rData(6)
                End If
                If IsDBNull(rData(7)) Then
                    cpos = ""
                Else
                    cpos = rData(7)
                End If
                ' Must be reset before each call. controlDatos only writes "1" into positions with
                ' the Mid$ statement, and that statement replaces characters without changing the
                ' string's length.
                sLiBas = "00000000"
                Call controlDatos()
                l = l + 1

                fila = Me.ListView1.Items.Add(" ")
                ' The status cell is green only when no flag is set, and red otherwise. Each
                ' checked field is also shown in yellow when its own flag is set.
                If sLiBas = "00000000" Then
                    fila.SubItems.Add(" ").BackColor = Color.Green
                Else
                    fila.SubItems.Add(" ").BackColor = Color.Red
                End If
                If Mid$(sLiBas, 1, 1) = "0" Then
                    fila.SubItems.Add(refe).BackColor = Color.White
                Else
                    fila.SubItems.Add(refe).BackColor = Color.Yellow
                End If
                If Mid$(sLiBas, 2, 1) = "0" Then
                    fila.SubItems.Add(nomb).BackColor = Color.White
                Else
                    fila.SubItems.Add(nomb).BackColor = Color.Yellow
                End If
                fila.SubItems.Add(titu)
                If Mid$(sLiBas, 3, 1) = "0" Then
                    ' A 20-digit account such as 12345678061234567890 is shown as
                    ' 1234-5678-06-1234567890. Button1_Click later removes these dashes by
                    ' position.
                    fila.SubItems.Add(Mid$(cuen, 1, 4) & "-" & Mid$(cuen, 5, 4) & "-" & Mid$(cuen, 9, 2) & "-" & Mid$(cuen, 11, 10)).BackColor = Color.White
                Else
                    fila.SubItems.Add(Mid$(cuen, 1, 4) & "-" & Mid$(cuen, 5, 4) & "-" & Mid$(cuen, 9, 2) & "-" & Mid$(cuen, 11, 10)).BackColor = Color.Yellow
                End If
                fila.SubItems.Add(domi)
                fila.SubItems.Add(loca)
                fila.SubItems.Add(prov)
                If Mid$(sLiBas, 8, 1) = "0" Then
                    fila.SubItems.Add(cpos).BackColor = Color.White
                Else
                    fila.SubItems.Add(cpos).BackColor = Color.Yellow
                End If
                fila.SubItems.Add(Trim(Str(l)))
                fila.SubItems.Add(sLiBas)
                ' Without this, the ListView would ignore the BackColor set on each subitem.
                fila.UseItemStyleForSubItems = False
            Next

        Catch ex As Exception
            MessageBox.Show("ERROR al crear listview de LIBRADOS:" & vbCrLf & ex.Message, " -- ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the current record held in the shared fields and records each failure as a "1" in
    ''' sLiBas. An empty account or postal code is not flagged; only one that is present and
    ''' malformed is.
    ''' </summary>
    Public Sub controlDatos()
        Dim dc As String
        Dim cuent As String
        Dim resto As String
        If Trim(refe) = "" Then Mid$(sLiBas, 1, 1) = "1"
        If Trim(nomb) = "" Then Mid$(sLiBas, 2, 1) = "1"
        If Trim(cuen) <> "" Then
            If Len(cuen) <> 20 Then
                Mid$(sLiBas, 3, 1) = "1"
            Else
                If Not IsNumeric(cuen) Then
                    Mid$(sLiBas, 3, 1) = "1"
                Else
                    ' An all-zero first block or last block counts as invalid, even when the check
                    ' digits would match.
                    If Mid$(cuen, 1, 4) = "0000" Or Mid$(cuen, 11, 10) = "0000000000" Then
                        Mid$(sLiBas, 3, 1) = "1"
                    Else
                        ' Positions 9 and 10 are the stored check digits. The first eight digits
                        ' and the last ten digits are passed to HallarDC, which writes its result
                        ' into dDC.
                        dc = Mid$(cuen, 9, 2)
                        cuent = Mid$(cuen, 1, 4) & Mid$(cuen, 5, 4)
                        resto = Mid$(cuen, 11, 10)
                        ' dDC must hold two characters before HallarDC runs, because the Mid$
                        ' statement there can only overwrite existing characters.
                        dDC = "  "
                        Call HallarDC(cuent, resto)
                        If dDC <> dc Then
                            Mid$(sLiBas, 3, 1) = "1"
                        End If
                    End If
                End If

            End If
        End If
        If Trim(cpos) <> "" Then
            If Not IsNumeric(cpos) Then
                Mid$(sLiBas, 8, 1) = "1"
            Else
                If Len(cpos) <> 5 Then
                    Mid$(sLiBas, 8, 1) = "1"
                Else
                    ' The first two digits must be from 01 to 52. For example, 28001 gives 28 and
                    ' passes, while 00123 or 60001 is flagged. IsNumeric has already passed at
                    ' this point, so CInt does not see text.
                    If CInt(Mid$(cpos, 1, 2)) < 1 Or CInt(Mid$(cpos, 1, 2)) > 52 Then
                        Mid$(sLiBas, 8, 1) = "1"
                    End If
                End If
            End If
        End If
    End Sub
    Public Sub ConectarBD()
        ' siAbierta still holds the path from the previously chosen database at this point, so
        ' this closes the earlier connection.
        If My.Computer.FileSystem.FileExists(siAbierta) AndAlso dbConnection IsNot Nothing Then
            dbConnection.Close()
        End If

        Try
            dbConnection = New OleDbConnection(CadenaConexion)
            ' A failure is only reported. dbConnection then holds an unopened connection, and
            ' abrirTabla still runs with it.
            dbConnection.Open()
        Catch ex As Exception
            MessageBox.Show("Error al crear la conexión:" & vbCrLf & ex.Message)
        End Try

    End Sub
    Public Sub abrirTabla()

        dbDataSet = New DataSet()
        dbDataAdapter = New OleDbDataAdapter(sSel0 & NombreTabla, dbConnection)
        Dim constructorComandos As OleDbCommandBuilder = New OleDbCommandBuilder(dbDataAdapter)
        ' AddWithKey also loads the table's primary key into the DataTable.
        dbDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
        Try
            dbDataAdapter.Fill(dbDataSet, NombreTabla)
            Call cargarDatos()
        Catch ex As Exception
            MessageBox.Show("Error en Fill:" & vbCrLf & ex.Message)
        End Try
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim elem As ListViewItem
        ' FileOpen throws, and leaves Err unset, when it cannot open the file.
        Dim errorAlAbrir As Boolean
        ' FreeFile returns the lowest unused file number. The log number is requested only after
        ' this one is opened, so the two numbers differ.
        nCanOut = FreeFile()
        Try
            FileOpen(nCanOut, sFilOut, OpenMode.Output)
        Catch ex As Exception
            errorAlAbrir = True
        End Try
        If errorAlAbrir Then
            MsgBox("Error al abrir el fichero " & sFilOut)
            FileClose(nCanOut)
            Exit Sub
        Else
            nCanLog = FreeFile()
            Try
                FileOpen(nCanLog, sFilLog, OpenMode.Output)
            Catch ex As Exception
                errorAlAbrir = True
            End Try
            If errorAlAbrir Then
                MsgBox("Error al abrir el fichero " & sFilLog)
                FileClose(nCanOut)
                Exit Sub
            Else

                sLinOut = "Referencia   Nombre del Cliente                       Titular de la cuenta                     Entidad Oficina DC Cuenta de adeudo Domicilio del titular                    Localidad del titular                    Codigo Postal  Nombre del contacto                      Email                                                                                                                                                                                Teléfono        Teléfono móvil  Nombre del segundo contacto              Email                                                                                                                                                                                Teléfono        Teléfono móvil "
                PrintLine(nCanOut, sLinOut)
                PrintLine(nCanLog, sLinOut)
                sLinOut = "------------ ---------------------------------------- ---------------------------------------- ------- ------- -- ---------------- ---------------------------------------- ---------------------------------------- -------------- ---------------------------------------- ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------ --------------- --------------- ---------------------------------------- ------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------ --------------- ---------------"
                PrintLine(nCanOut, sLinOut)
                PrintLine(nCanLog, sLinOut)
                Try
                    For Each elem In Me.ListView1.Items
                        ' Each field is trimmed, padded with spaces and cut to its column width.
                        ' Every later piece is followed by a single separating space.
                        refe = Mid$(Trim(elem.SubItems(2).Text) & Space(50), 1, 12)
                        nomb = Mid$(Trim(elem.SubItems(3).Text) & Space(50), 1, 40)
                        titu = Mid$(Trim(elem.SubItems(4).Text) & Space(50), 1, 40)
                        cuen = Mid$(Trim(elem.SubItems(5).Text) & Space(50), 1, 40)
                        domi = Mid$(Trim(elem.SubItems(6).Text) & Space(50), 1, 40)
                        loca = Mid$(Trim(elem.SubItems(7).Text) & Space(50), 1, 40)
                        ' Column 9 is the postal code; column 8, the province, is left out of the
                        ' output.
                        cpos = Mid$(Trim(elem.SubItems(9).Text) & Space(50), 1, 5)
                        refe = refe & Space(12 - Len(refe)) & " "
                        nomb = nomb & Space(40 - Len(nomb)) & " "
                        ' Skips the dashes added in cargarDatos. "1234-5678-06-1234567890" becomes
                        ' 1234, four spaces, 5678, four spaces, 06, a space, the ten digits and
                        ' seven spaces, which is 36 characters. This matches the header's Entidad,
                        ' Oficina, DC and account widths.
                        cuen = Mid$(cuen, 1, 4) & "    " & Mid$(cuen, 6, 4) & "    " & Mid$(cuen, 11, 2) & " " & Mid$(cuen, 14, 10) & "       "
                        titu = titu & Space(40 - Len(titu)) & " "
                        domi = domi & Space(40 - Len(domi)) & " "
                        loca = loca & Space(40 - Len(loca)) & " "
                        cpos = cpos & " "
                        sLinOut = refe & nomb & titu & cuen & domi & loca & cpos
                        ' The fields fill 13+41+41+36+41+41+6 = 219 characters. The rest of the
                        ' 735-character record, which covers the contact, email and phone columns
                        ' in the header, is left blank.
                        sLinOut = sLinOut & Space(735 - Len(sLinOut))
                        ' The flags come from the hidden column, not from rerunning controlDatos.
                        ' A record with no flags set goes to the output file; otherwise its line
                        ' goes to the log, followed by one message for each flag that is set.
                        sLiBas = Trim(elem.SubItems(11).Text)
                        If sLiBas = "00000000" Then
                            PrintLine(nCanOut, sLinOut)
                        Else
                            PrintLine(nCanLog, sLinOut)
                            If Mid$(sLiBas, 1, 1) = "1" Then
                                PrintLine(nCanLog, "No existe la REFERENCIA")
                            End If
                            If Mid$(sLiBas, 2, 1) = "1" Then
                                PrintLine(nCanLog, "No existe NOMBRE LIBRADO")
                            End If
                            If Mid$(sLiBas, 3, 1) = "1" Then
                                PrintLine(nCanLog, "Datos de la CUENTA erroneos")
                            End If
                            If Mid$(sLiBas, 8, 1) = "1" Then
                                PrintLine(nCanLog, "Datos del CODIGO POSTAL erroneos")
                            End If
                        End If
                    Next
                    MessageBox.Show("Proceso terminado - FICHERO CREADO = " & sFilOut)
                Catch ex As Exception
                    MessageBox.Show("ERROR al crear FICHERO = :" & sFilOut)
                End Try

                ' With no arguments, FileClose closes every file opened with FileOpen, which
                ' covers both the output and the log.
                FileClose()

            End If
        End If
    End Sub
    ''' <summary>
    ''' Computes two mod-11 check digits into dDC: the first from the eight digits in V1 and the
    ''' second from the ten digits in V2. Reading from the right, the weights are 6, 3, 7, 9, 10, 5,
    ''' 8, 4, 2 and 1. A result of 11 gives "0", 10 gives "1", and any other value is used as is.
    ''' For example, V1 = "00000001" gives S = 6 and 11 - 6 = 5, so the first digit is "5".
    ''' </summary>
    Public Sub HallarDC(ByRef V1 As String, ByRef V2 As String)
        Dim S, I As Integer
        Dim Pe(10) As Integer
        Pe(1) = 6
        Pe(2) = 3
        Pe(3) = 7
        Pe(4) = 9
        Pe(5) = 10
        Pe(6) = 5
        Pe(7) = 8
        Pe(8) = 4
        Pe(9) = 2
        Pe(10) = 1
        S = 0
        For I = 1 To 8
            S = S + Pe(I) * CInt(Mid$(V1, 9 - I, 1))
        Next
        If 11 - (S Mod 11) = 10 Then
            Mid$(dDC, 1, 1) = "1"
        ElseIf 11 - (S Mod 11) = 11 Then
            Mid$(dDC, 1, 1) = "0"
        Else
            Mid$(dDC, 1, 1) = Trim(Str(11 - (S Mod 11)))
        End If
        S = 0
        For I = 1 To 10
            S = S + Pe(I) * CInt(Mid$(V2, 11 - I, 1))
        Next

        If 11 - (S Mod 11) = 10 Then
            Mid$(dDC, 2, 1) = "1"
        ElseIf 11 - (S Mod 11) = 11 Then
            Mid$(dDC, 2, 1) = "0"
        Else
            Mid$(dDC, 2, 1) = Trim(Str(11 - (S Mod 11)))
        End If

    End Sub
End Class
