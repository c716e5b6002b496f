' Loads beneficiaries and their bank accounts from an Access database (Jet OLE DB) chosen by the
' user, shows one row per beneficiary in ListView1, and writes those rows to a fixed-width text
' file. Picking the file connects to the database and fills each of the two tables into a DataSet
' in turn. Each row becomes a 320-character line in TabLib, and sorting TabLib puts each
' reference's beneficiary line ahead of its account lines, so cargarListView can fold each group
' into one ListView row with up to four accounts. Button1 then writes every ListView row as an
' 836-character line, turning ISO codes into country names through tabPai, which is filled at form
' load. Most fields are shared scratch values that these methods overwrite record by record, and
' sflag stops the load chain at the first failure.
Imports System.Data.OleDb

Public Class frmEntrada
    ''' <summary>
    ''' Kept open after loading; ConectarBD closes it before opening the next database.
    ''' </summary>
    Public dbConnection As OleDbConnection
    Public dbDataTable As DataTable
    ''' <summary>
    ''' Replaced by every abrirTabla call, so it only ever holds the table opened last.
    ''' </summary>
    Public dbDataSet As DataSet
    Public dbDataAdapter As OleDbDataAdapter

    Public ArchivoDatos As String

    Public Tabla1 As String = "[Beneficiarios_Internacional]"
    Public Tabla2 As String = "[CuentasBeneficiarios_Internacional]"

    ''' <summary>
    ''' Table names are appended already wrapped in brackets, as in Tabla1 and Tabla2.
    ''' </summary>
    Public sSel0 As String = "SELECT * FROM "

    Public NombreBaseDatos As String

    Public siAbierta As String
    Public sFilOut As String
    Public sLinOut As String
    Public sFilTmp As String
    Public sLinTmp As String
    Public sFilLog As String

    Public nCanOut As Integer
    Public nCanTmp As Integer
    Public nCanLog As Integer

    Public CadenaConexion As String

    ''' <summary>
    ''' Has two roles: during loading it records that every step so far succeeded, and inside
    ''' cargarListView it marks the first stored line.
    ''' </summary>
    Public sflag As Boolean

    Public nTab As Long = 1000000
    ''' <summary>
    ''' Holds indices 0 to nTab. Loaders fill slots 1 to iConReg with 320-character lines, and the
    ''' rest stay empty strings.
    ''' </summary>
    Public TabLib(nTab) As String

    ''' <summary>
    ''' Shared counter for both loaders. It gives every stored line its own TabLib slot and its
    ''' six-digit sequence number, and it keeps counting from beneficiaries into accounts.
    ''' </summary>
    Public iConReg As Long
    Public iLee As Long = 0

    Public refe As String = ""
    ''' <summary>
    ''' These hold one record at a time. The loaders, Guardar_Linea, linea_listW and Button1 all
    ''' overwrite them, so their content always reflects the last call made.
    ''' </summary>
    Public niff As String = ""
    Public nomb As String = ""
    Public domi As String = ""
    Public loca As String = ""
    Public cpos As String = ""
    Public ema1 As String = ""
    Public ema2 As String = ""
    Public xpai As String = ""

    Public idio As String = "" ' Idioma

    Public fpag As String = "" ' forma de pago: "T" = transferencia.

    ''' <summary>
    ''' Slots 1 to 4 hold up to four accounts of the current beneficiary, and slot 0 is not touched.
    ''' </summary>
    Public cuen(4) As String
    Public pais(4) As String
    Public swit(4) As String

    Public mcue As String
    Public mswi As String
    Public mpai As String

    ''' <summary>
    ''' Entries 1 to 251 hold a two-letter code followed directly by the country name.
    ''' </summary>
    Public tabPai(300) As Object
    Public tabPro(52) As Object

    ''' <summary>
    ''' Lets the user pick a database and runs the whole load chain: connect, beneficiaries,
    ''' accounts, sort, then fill the ListView.
    ''' </summary>
    Private Sub Image1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Image1.Click

        CajaComunOpen.Title = "Abrir fichero a filtrar"                       ' abrir dialogo para archivo de origen de datos
        CajaComunOpen.CheckFileExists = True
        CajaComunOpen.CheckPathExists = True
        CajaComunOpen.Filter = "Archivos de texto (*.mcr)|*.mcr|Todos los archivos (*.*)|*.*"
        CajaComunOpen.FileName = ""                                           ' Cancelar no devuelve el fichero anterior
        CajaComunOpen.ShowDialog()
        NombreBaseDatos = CajaComunOpen.FileName
        tbEntrada.Text = NombreBaseDatos

        If Trim(NombreBaseDatos) <> "" Then                                   ' No se ha pulsado el boton Cancelar

            CadenaConexion = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & _
            NombreBaseDatos & ";Persist Security Info=False;" & _
            "Jet OLEDB:Database Password=YOUR_DB_PASSWORD"

            ' The last three characters of the path are swapped for another extension, e.g.
            ' "C:\d\datos.mcr" gives "C:\d\datos.txt". This assumes a three-character extension.
            siAbierta = Mid$(NombreBaseDatos, 1, Len(NombreBaseDatos) - 3) & "ldb"
            sFilOut = Mid$(NombreBaseDatos, 1, Len(NombreBaseDatos) - 3) & "txt"
            sFilTmp = Mid$(NombreBaseDatos, 1, Len(NombreBaseDatos) - 3) & "tmp"
            sFilLog = Mid$(NombreBaseDatos, 1, Len(NombreBaseDatos) - 3) & "log"

            iConReg = 0
            ' Clearing the table first keeps lines from a previously loaded file out of the new
            ' sort.
            For iLee = 0 To nTab                          ' vacio la tabla de Lib Varios
                TabLib(iLee) = ""
            Next

            ' Each step runs only if every earlier one succeeded, because each error handler sets
            ' sflag to False.
            sflag = True
            ConectarBD()
            If sflag <> False Then
                abrirTabla(Tabla1)
            End If
            If sflag <> False Then
                ' The beneficiaries must be read before the second abrirTabla, because that call
                ' replaces dbDataSet and the first table goes with it.
                cargarBeneficiarios(Tabla1)
            End If
            If sflag <> False Then
                abrirTabla(Tabla2)
            End If
            If sflag <> False Then
                cargarCuentas(Tabla2)
            End If
            If sflag <> False Then
                ' Empty slots sort first. Filled lines with the same first ten characters end up
                ' together, and the type " 1 " beneficiary line comes before the type " 2 "
                ' account lines. cargarListView depends on this order.
                Array.Sort(TabLib)
                cargarListView()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Turns each account row into a 320-character type 2 line in TabLib. Column 1 is the
    ''' reference, column 2 the account and column 4 the SWIFT code.
    ''' </summary>
    Sub cargarCuentas(ByRef NombreTabla As String)
        Dim fila As DataRow

        Dim nro As String

        nro = ""

        Try
            For Each fila In dbDataSet.Tables(NombreTabla).Rows
                If IsDBNull(fila(2)) Then
                    mcue = ""
                Else
                    mcue = fila(2)
                End If
                If IsDBNull(fila(1)) Then
                    niff = ""
                Else
                    niff = fila(1)
                End If
                If IsDBNull(fila(4)) Then
                    mswi = ""
                Else
                    mswi = fila(4)
                End If

                ' Rows with a blank account or one made only of zeros, e.g. "0000", are skipped
                ' and get no counter value.
                If Trim(mcue) <> "" And Trim(mcue) <> StrDup(Len(Trim(mcue)), "0") Then

                    iConReg = iConReg + 1
                    ' Zero-pads the counter to six digits: 7 gives Str " 7", which trims to "7",
                    ' so the result is "000007".
                    nro = StrDup(6 - Len(Trim(Str(iConReg))), "0") & Trim(Str(iConReg))
                    ' Appending 100 spaces and then cutting with Mid pads short values and
                    ' truncates long ones to a fixed width.
                    niff = niff & Space(100)
                    niff = Mid(niff, 1, 10)
                    mcue = mcue & Space(100)
                    mcue = Mid(mcue, 1, 34)
                    mswi = mswi & Space(100)
                    mswi = Mid(mswi, 1, 11)
                    ' Characters 5 and 6 of a BIC (SWIFT) code are its country code.
                    mpai = Mid(mswi, 5, 2)

                    ' The line layout is reference 1-10, type 11-13, number 14-19, account 21-54,
                    ' SWIFT 56-66 and country 68-69. cargarListView reads the account and SWIFT
                    ' back from these offsets.
                    sLinTmp = niff & " 2 " & nro & " " & mcue & " " & mswi & " " & mpai
                    ' Pads the line to the shared 320-character width. An account line is 69
                    ' characters, so 251 spaces are added.
                    sLinTmp = sLinTmp & Space(320 - Len(sLinTmp))
                    TabLib(iConReg) = sLinTmp

                End If
            Next fila
        Catch oExcep As Exception
            ' Lines stored before the failing row stay in TabLib, but sflag stops the later steps.
            MessageBox.Show("ERROR al cargar CUENTAS BENEFICIARIOS:" & vbCrLf & oExcep.Message, " -- ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            sflag = False

        End Try

    End Sub

    ''' <summary>
    ''' Turns each beneficiary row into a 320-character type 1 line in TabLib, reading columns 0 to
    ''' 5, 11 and 12.
    ''' </summary>
    Sub cargarBeneficiarios(ByRef NombreTabla As String)
        Dim fila As DataRow
        Dim nro As String

        Try
            For Each fila In dbDataSet.Tables(NombreTabla).Rows
                If IsDBNull(fila(0)) Then
                    niff = ""
                Else
                    niff = fila(0)
                End If
                If IsDBNull(fila(1)) Then
                    idio = ""
                Else
                    idio = fila(1)
                End If
                If IsDBNull(fila(2)) Then
                    nomb = ""
                Else
                    nomb = fila(2)
                End If
                If IsDBNull(fila(3)) Then
                    domi = ""
                Else
                    domi = fila(3)
                End If
                If IsDBNull(fila(4)) Then
                    cpos = ""
                Else
                    cpos = fila(4)
                End If
                If IsDBNull(fila(5)) Then
                    loca = ""
                Else
                    loca = fila(5)
                End If
                If IsDBNull(fila(11)) Then
                    ema1 = ""
                Else
                    ema1 = fila(11)
                End If
                If IsDBNull(fila(12)) Then
                    ema2 = ""
                Else
                    ema2 = fila(12)
                End If

                ' Every beneficiary row counts, including ones with empty fields, unlike accounts.
                iConReg = iConReg + 1
                nro = StrDup(6 - Len(Trim(Str(iConReg))), "0") & Trim(Str(iConReg))

                niff = niff & Space(100)
                niff = Mid(niff, 1, 10)
                nomb = nomb & Space(100)
                ' For example, "ACME" becomes "ACME" followed by 32 spaces, and a name longer than
                ' 36 characters loses its tail.
                nomb = Mid(nomb, 1, 36)

                domi = domi & Space(100)
                domi = Mid(domi, 1, 36)

                loca = loca & Space(100)
                loca = Mid(loca, 1, 21)

                cpos = cpos & Space(100)
                cpos = Mid(cpos, 1, 10)

                idio = idio & Space(100)
                idio = Mid(idio, 1, 1)

                ema1 = ema1 & Space(100)
                ema1 = Mid(ema1, 1, 63)

                ema2 = ema2 & Space(100)
                ema2 = Mid(ema2, 1, 63)

                ' The layout is reference 1-10, type 11-13, number 14-19, language 21, name 23-58,
                ' address 60-95, postcode 97-106, locality 108-128, first email 130-192 and second
                ' email 194-256. Guardar_Linea reads these same offsets.
                sLinTmp = niff & " 1 " & nro & " " & idio & " " & nomb & " " & domi & " " & cpos & " " & loca & " " & ema1 & " " & ema2
                ' A beneficiary line is 256 characters, so 64 spaces bring it to 320.
                sLinTmp = sLinTmp & Space(320 - Len(sLinTmp))
                TabLib(iConReg) = sLinTmp

            Next fila
        Catch oExcep As Exception
            MessageBox.Show("ERROR al cargar BENEFICIARIOS:" & vbCrLf & oExcep.Message, " -- ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            sflag = False

        End Try

    End Sub


    ''' <summary>
    ''' Walks the sorted TabLib and adds one ListView row per reference: its beneficiary data plus
    ''' up to four accounts.
    ''' </summary>
    Sub cargarListView()
        Dim i As Integer
        Dim j As Integer

        ' Clear removes both the items and the columns, so a second load starts from an empty
        ' grid.
        ListView1.Clear()
        ' definición de propiedades del ListView

        With ListView1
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

        ' The zero-width first column hides the item's own text. The column order sets the
        ' SubItems indices that linea_listW writes and Button1 reads back.
        ListView1.Columns.Add("", 0, HorizontalAlignment.Left)
        ListView1.Columns.Add(" ", 10, HorizontalAlignment.Center)
        ListView1.Columns.Add("Referencia", 90, HorizontalAlignment.Left)
        ListView1.Columns.Add("NOMBRE", 150, HorizontalAlignment.Left)
        ListView1.Columns.Add("DOMICILIO", 120, HorizontalAlignment.Left)
        ListView1.Columns.Add("POSTAL", 90, HorizontalAlignment.Left)
        ListView1.Columns.Add("LOCALIDAD", 90, HorizontalAlignment.Left)
        ListView1.Columns.Add("ISO-1", 50, HorizontalAlignment.Center)
        ListView1.Columns.Add("Iban-1", 200, HorizontalAlignment.Left)
        ListView1.Columns.Add("Swift-1", 110, HorizontalAlignment.Left)
        ListView1.Columns.Add("ISO-2", 50, HorizontalAlignment.Center)
        ListView1.Columns.Add("Iban-2", 200, HorizontalAlignment.Left)
        ListView1.Columns.Add("Swift-2", 110, HorizontalAlignment.Left)
        ListView1.Columns.Add("ISO-3", 50, HorizontalAlignment.Center)
        ListView1.Columns.Add("Iban-3", 200, HorizontalAlignment.Left)
        ListView1.Columns.Add("Swift-3", 110, HorizontalAlignment.Left)
        ListView1.Columns.Add("ISO-4", 50, HorizontalAlignment.Center)
        ListView1.Columns.Add("Iban-4", 200, HorizontalAlignment.Left)
        ListView1.Columns.Add("Swift-4", 110, HorizontalAlignment.Left)
        ListView1.Columns.Add("Idioma", 30, HorizontalAlignment.Center)
        ListView1.Columns.Add("Email 1", 150, HorizontalAlignment.Left)
        ListView1.Columns.Add("Email 2", 150, HorizontalAlignment.Left)

        ' Leer el array TabLib de datos ya cargados
        niff = ""
        ' Here sflag means that no line has been read yet. It is left False once any line is
        ' found.
        sflag = True
        For iLee = 1 To nTab            ' Se lee a partir de 1 porque el 0 fue vacio previamente

            If TabLib(iLee) <> "" Then
                ' The first filled line starts the first group, and its fields are taken as the
                ' beneficiary's.
                If sflag = True Then
                    sflag = False
                    niff = Mid(TabLib(iLee), 1, 10)
                    i = 0
                    For j = 1 To 4
                        cuen(j) = ""
                        pais(j) = ""
                        swit(j) = ""
                    Next
                    Guardar_Linea(iLee)
                Else
                    ' The reference changed, so the previous group is written out before its
                    ' fields are reset and overwritten by the new line.
                    If niff <> Mid(TabLib(iLee), 1, 10) Then
                        linea_listW()
                        i = 0
                        For j = 1 To 4
                            cuen(j) = ""
                            pais(j) = ""
                            swit(j) = ""
                        Next
                        niff = Mid(TabLib(iLee), 1, 10)
                        Guardar_Linea(iLee)
                    Else
                        ' Account lines past the fourth in a group are dropped. With five, the one
                        ' with the highest sequence number is lost.
                        If i < 4 Then
                            i = i + 1
                            cuen(i) = Mid(TabLib(iLee), 21, 34)
                            swit(i) = Mid(TabLib(iLee), 56, 11)
                            ' The ISO code is taken from the SWIFT code again, not from the stored
                            ' country column.
                            pais(i) = Mid(swit(i), 5, 2)
                        End If
                    End If
                End If
            End If

        Next iLee                               ' incrementa los registros leidos

        ' Writes the last group, which no reference change would flush. If no line was found, niff
        ' is still "" and no row is added.
        If niff <> "" Then
            linea_listW()
        End If

        FileClose()

    End Sub


    ''' <summary>
    ''' Adds one ListView row from the current field values. Its subitem order must match the
    ''' columns built in cargarListView.
    ''' </summary>
    Sub linea_listW()
        Dim myListViewItem As ListViewItem = ListView1.Items.Add("")

        ' Subitem 1 is the narrow marker column shown in green.
        myListViewItem.SubItems.Add(" ").BackColor = Color.Green

        myListViewItem.SubItems.Add(niff).BackColor = Color.White
        myListViewItem.SubItems.Add(nomb).BackColor = Color.White
        myListViewItem.SubItems.Add(domi)
        myListViewItem.SubItems.Add(cpos).BackColor = Color.White
        myListViewItem.SubItems.Add(loca)
        myListViewItem.SubItems.Add(pais(1))
        myListViewItem.SubItems.Add(cuen(1))
        myListViewItem.SubItems.Add(swit(1))
        myListViewItem.SubItems.Add(pais(2))
        myListViewItem.SubItems.Add(cuen(2))
        myListViewItem.SubItems.Add(swit(2))
        myListViewItem.SubItems.Add(pais(3))
        myListViewItem.SubItems.Add(cuen(3))
        myListViewItem.SubItems.Add(swit(3))
        myListViewItem.SubItems.Add(pais(4))
        myListViewItem.SubItems.Add(cuen(4))
        myListViewItem.SubItems.Add(swit(4))

        myListViewItem.SubItems.Add(idio)
        myListViewItem.SubItems.Add(ema1)
        myListViewItem.SubItems.Add(ema2)

        myListViewItem.UseItemStyleForSubItems = False      'Subitem puede tener otro color'

    End Sub

    ''' <summary>
    ''' Reads the beneficiary fields back from a type 1 line at the offsets written by
    ''' cargarBeneficiarios. iLee is only read.
    ''' </summary>
    Sub Guardar_Linea(ByRef iLee As Long)
        niff = Mid(TabLib(iLee), 1, 10)
        idio = Mid(TabLib(iLee), 21, 1)
        nomb = Mid(TabLib(iLee), 23, 36)
        domi = Mid(TabLib(iLee), 60, 36)
        cpos = Mid(TabLib(iLee), 97, 10)
        loca = Mid(TabLib(iLee), 108, 21)
        ema1 = Mid(TabLib(iLee), 130, 63)
        ema2 = Mid(TabLib(iLee), 194, 63)

    End Sub


    ''' <summary>
    ''' Opens a new connection from CadenaConexion. On failure it shows the message and clears
    ''' sflag.
    ''' </summary>
    Sub ConectarBD()
        If dbConnection IsNot Nothing Then dbConnection.Close() ' Cierra la base abierta antes
        ' Create connection object.
        Try
            dbConnection = New OleDbConnection(CadenaConexion)
            dbConnection.Open()
        Catch oException As Exception
            MessageBox.Show("Error al crear la conexión:" & vbCrLf & oException.Message)
            sflag = False
        End Try

    End Sub

    ''' <summary>
    ''' Runs SELECT * on the table into a new DataSet under the table's name, so callers look it up
    ''' by that same name.
    ''' </summary>
    Sub abrirTabla(ByRef NombreTabla As String)

        dbDataSet = New DataSet
        dbDataAdapter = New OleDbDataAdapter(sSel0 & NombreTabla, dbConnection)
        Dim dbCmdBuilder As New OleDbCommandBuilder(dbDataAdapter)

        ' Brings in key information along with the data.
        dbDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey

        Try
            ' Fill uses the connection that is already open and leaves it open.
            dbDataAdapter.Fill(dbDataSet, NombreTabla)

        Catch oExec As Exception
            MessageBox.Show("Error en Fill:" & vbCrLf & oExec.Message)
            sflag = False
        End Try

    End Sub

    ''' <summary>
    ''' Writes every ListView row to sFilOut as an 836-character fixed-width line, after two header
    ''' lines.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim objListViewItem As ListViewItem
        Dim objListView As ListView.ListViewItemCollection
        Dim blancos40 As String
        Dim blancos40b As String
        Dim i As Integer

        ' FreeFile returns an unused file number for the VB file functions.
        nCanOut = FreeFile()
        Try
            ' Output mode creates the file or empties an existing one.
            FileOpen(nCanOut, sFilOut, OpenMode.Output)
        Catch
            If Err.Number <> 0 Then                         ' Error al abrir el fichero de salida
                MsgBox("Error al abrir el fichero " & sFilOut)
                FileClose(nCanOut)
                GoTo Salir_boton
            End If
        End Try

        objListView = ListView1.Items

        sLinOut = "Referencia   Nombre de beneficiario                   Domicilio del beneficiario                                             Localidad del beneficiario      Provincia                            Código Postal Pais-1                                   Código ISO-1 Iban-1                             Swift-1     Pais-2                                   Código ISO-2 Iban-2                             Swift-2     Pais-3                                   Código ISO-3 Iban-3                             Swift-3     Pais-4                                   Código ISO-4 Iban-4                             Swift-4     Nombre del contacto                      Email                                                           Nombre del segundo contacto              Email                                                          Referencia  IFP"
        PrintLine(nCanOut, sLinOut)
        sLinOut = "------------ ---------------------------------------- ---------------------------------------------------------------------- ------------------------------- ------------------------------------ ------------- ---------------------------------------- ------------ ---------------------------------- ----------- ---------------------------------------- ------------ ---------------------------------- ----------- ---------------------------------------- ------------ ---------------------------------- ----------- ---------------------------------------- ------------ ---------------------------------- ----------- ---------------------------------------- --------------------------------------------------------------- ---------------------------------------- ------------------------------------------------------------------------------"
        PrintLine(nCanOut, sLinOut)

        Try
            ' Recorrer la ListView y obtener los valores
            For Each objListViewItem In objListView
                ' Fields are trimmed and padded again to the output widths, which are wider than
                ' the stored ones: reference 12, name 40, address 70 and locality 31.
                niff = Trim(objListViewItem.SubItems(2).Text) & Space(100)
                niff = Mid(niff, 1, 12)
                nomb = Trim(objListViewItem.SubItems(3).Text) & Space(100)
                nomb = Mid(nomb, 1, 40)
                domi = Trim(objListViewItem.SubItems(4).Text) & Space(100)
                domi = Mid(domi, 1, 70)
                loca = Trim(objListViewItem.SubItems(6).Text) & Space(100)
                loca = Mid(loca, 1, 31)
                cpos = Trim(objListViewItem.SubItems(5).Text) & Space(100)
                cpos = Mid(cpos, 1, 10)

                pais(1) = Trim(objListViewItem.SubItems(7).Text)
                cuen(1) = Trim(objListViewItem.SubItems(8).Text)
                swit(1) = Trim(objListViewItem.SubItems(9).Text)

                pais(2) = Trim(objListViewItem.SubItems(10).Text)
                cuen(2) = Trim(objListViewItem.SubItems(11).Text)
                swit(2) = Trim(objListViewItem.SubItems(12).Text)

                pais(3) = Trim(objListViewItem.SubItems(13).Text)
                cuen(3) = Trim(objListViewItem.SubItems(14).Text)
                swit(3) = Trim(objListViewItem.SubItems(15).Text)

                pais(4) = Trim(objListViewItem.SubItems(16).Text)
                cuen(4) = Trim(objListViewItem.SubItems(17).Text)
                swit(4) = Trim(objListViewItem.SubItems(18).Text)

                idio = Trim(objListViewItem.SubItems(19).Text) & Space(100)
                idio = Mid(idio, 1, 1)
                ema1 = Trim(objListViewItem.SubItems(20).Text) & Space(100)
                ema1 = Mid(ema1, 1, 63)
                ema2 = Trim(objListViewItem.SubItems(21).Text) & Space(100)
                ema2 = Mid(ema2, 1, 63)

                ' =================================================
                ' Carga_ISO_PAIS

                For i = 1 To 4
                    If Trim(cuen(i)) <> "" Then
                        ' The ISO code is passed trimmed, before padding. An empty or unknown code
                        ' yields "Nulo".
                        xpai = Carga_Paises(pais(i))
                        swit(i) = swit(i) & Space(100)
                        swit(i) = Mid(swit(i), 1, 11)
                        cuen(i) = cuen(i) & Space(100)
                        cuen(i) = Mid(cuen(i), 1, 34)
                        pais(i) = pais(i) & Space(100)
                        pais(i) = Mid(pais(i), 1, 2)
                        ' Each account block is 100 characters: country name 40, blank, ISO code 2
                        ' plus 11 blanks filling the 12-character column and its separator,
                        ' account 34, blank, SWIFT 11. The ISO code is padded to two characters,
                        ' blank when the SWIFT is short, to keep the block aligned.
                        cuen(i) = xpai & " " & pais(i) & "           " & cuen(i) & " " & swit(i)
                    Else
                        ' An empty slot still takes 100 characters (40 + 14 + 34 + 1 + 11), so the
                        ' following columns stay aligned.
                        cuen(i) = Space(40) & "              " & Space(34) & " " & Space(11)
                    End If
                Next

                ' =================================================
                If idio = "3" Then
                    idio = "I"
                Else
                    idio = "E"
                End If

                fpag = "T"
                blancos40 = StrDup(40, " ")  ' Nombres de contacto en blanco (40)
                blancos40b = StrDup(40, " ")

                ' Up to the postcode field plus its four spaces is 208 characters. The four
                ' account blocks and their separators add 403 (611), the contacts and emails add
                ' 210 (821), and reference, language and payment add 14 (835).
                sLinOut = niff & " " & nomb & " " & domi & " " & loca & " " & Space(36) & " " & cpos & "    " & cuen(1) & " " & cuen(2) & " " & cuen(3) & " " & cuen(4) & " " & blancos40 & " " & ema1 & " " & blancos40b & " " & ema2 & niff & idio & fpag
                ' With the lengths fixed as above, this adds a single space to reach 836.
                sLinOut = sLinOut & Space(836 - Len(sLinOut))
                PrintLine(nCanOut, sLinOut)

            Next

            MessageBox.Show("Proceso terminado - FICHERO CREADO = " & sFilOut)

        Catch oExec As Exception
            MessageBox.Show("Error en Fill:" & vbCrLf & oExec.Message)
            sflag = False
        End Try

        ' Closes every file opened with FileOpen, including nCanOut.
        FileClose()

Salir_boton:

    End Sub

    ''' <summary>
    ''' Fills tabPai slots 1 to 251. Carga_Paises searches exactly this range.
    ''' </summary>
    Sub llenar_paises()
        tabPai(1) = "AFAFGANISTAN"
        tabPai(2) = "ALALBANIA"
        tabPai(3) = "DEALEMANIA"
        tabPai(4) = "ADANDORRA"
        tabPai(5) = "AOANGOLA"
        tabPai(6) = "AIANGUILLA"
        tabPai(7) = "AQANTARTIDA"
        tabPai(8) = "MKANTIGUA REPUBLICA YUG. DE MACEDONIA"
        tabPai(9) = "AGANTIGUA Y BARBUDA"
        tabPai(10) = "ANANTILLAS NEERLANDESAS"
        tabPai(11) = "SAARABIA SAUDITA"
        tabPai(12) = "DZARGELIA"
        tabPai(13) = "ARARGENTINA"
        tabPai(14) = "AMARMENIA"
        tabPai(15) = "AWARUBA"
        tabPai(16) = "AUAUSTRALIA"
        tabPai(17) = "ATAUSTRIA"
        tabPai(18) = "AZAZERBAIYAN"
        tabPai(19) = "BSBAHAMAS"
        tabPai(20) = "BHBAHREIN"
        tabPai(21) = "XBBANCO CENTRAL EUROPEO"
        tabPai(22) = "BDBANGLADESH"
        tabPai(23) = "BBBARBADOS"
        tabPai(24) = "BEBELGICA"
        tabPai(25) = "BZBELICE"
        tabPai(26) = "BJBENIN"
        tabPai(27) = "BMBERMUDAS"
        tabPai(28) = "BTBHOUTAN"
        tabPai(29) = "BYBIELORRUSIA"
        tabPai(30) = "BOBOLIVIA"
        tabPai(31) = "BQBONAIRE, , SAN EUSTAQUIO Y SABA"
        tabPai(32) = "BABOSNIA-HERZEGOVINA"
        tabPai(33) = "BWBOTSWANA"
        tabPai(34) = "BRBRASIL"
        tabPai(35) = "BNBRUNEL"
        tabPai(36) = "BGBULGARIA"
        tabPai(37) = "BFBURKINA FASO"
        tabPai(38) = "BIBURUNDI"
        tabPai(39) = "CVCABO VERDE"
        tabPai(40) = "CMCAMERUN"
        tabPai(41) = "CACANADA"
        tabPai(42) = "CLCHILE"
        tabPai(43) = "CNCHINA"
        tabPai(44) = "CYCHIPRE"
        tabPai(45) = "VACIUDAD DEL VATICANO"
        tabPai(46) = "COCOLOMBIA"
        tabPai(47) = "KMCOMORES"
        tabPai(48) = "CDCONGO"
        tabPai(49) = "CGCONGO"
        tabPai(50) = "KPCOREA DEL NORTE"
        tabPai(51) = "KRCOREA DEL SUR"
        tabPai(52) = "CICOSTA DE MARFIL"
        tabPai(53) = "CRCOSTA RICA"
        tabPai(54) = "HRCROACIA"
        tabPai(55) = "CUCUBA"
        tabPai(56) = "CWCURACAO"
        tabPai(57) = "CZCZECH REPUBLIC"
        tabPai(58) = "DKDINAMARCA"
        tabPai(59) = "DJDJIBOUNTI"
        tabPai(60) = "DMDOMINICA"
        tabPai(61) = "ECECUADOR"
        tabPai(62) = "EGEGIPTO"
        tabPai(63) = "SVEL SALVADOR"
        tabPai(64) = "AEEMIRATOS ARABES UNIDOS"
        tabPai(65) = "ERERITREA"
        tabPai(66) = "SKESLOVAKIA"
        tabPai(67) = "SIESLOVENIA"
        tabPai(68) = "ESESPAÑA"
        tabPai(69) = "USESTADOS UNIDOS"
        tabPai(70) = "EEESTONIA"
        tabPai(71) = "ETETIOPIA"
        tabPai(72) = "FMFED. DE ESTADOS DE MICRONESIA"
        tabPai(73) = "FJFIDJI"
        tabPai(74) = "PHFILIPINAS"
        tabPai(75) = "FIFINLANDIA"
        tabPai(76) = "FRFRANCIA"
        tabPai(77) = "GAGABON"
        tabPai(78) = "GMGAMBIA"
        tabPai(79) = "GEGEORGIA"
        tabPai(80) = "GSGEORGIA DEL SUR E ISLAS SANDWICH"
        tabPai(81) = "GHGHANA"
        tabPai(82) = "GIGIBRALTAR"
        tabPai(83) = "GDGRANADA"
        tabPai(84) = "GRGRECIA"
        tabPai(85) = "GLGROENLANDIA"
        tabPai(86) = "GPGUADALUPE"
        tabPai(87) = "GUGUAM"
        tabPai(88) = "GTGUATEMALA"
        tabPai(89) = "GGGUERNSEYN C.I."
        tabPai(90) = "GNGUINEA"
        tabPai(91) = "GQGUINEA ECUATORIAL"
        tabPai(92) = "GWGUINEA-BISSAU"
        tabPai(93) = "GYGUYANA"
        tabPai(94) = "GFGUYANA FRANCESA"
        tabPai(95) = "HTHAITI"
        tabPai(96) = "HNHONDURAS"
        tabPai(97) = "HKHONG KONG"
        tabPai(98) = "HUHUNGRIA"
        tabPai(99) = "SBI.SALOMON"
        tabPai(100) = "TCI.TURQUESAS Y CAICOS"
        tabPai(101) = "WFI.WALLIS Y FORTUNA"
        tabPai(102) = "ININDIA"
        tabPai(103) = "IDINDONESIA"
        tabPai(104) = "XUINSTITUCIONES UNION EUROPEA"
        tabPai(105) = "IRIRAN"
        tabPai(106) = "IQIRAQ"
        tabPai(107) = "IEIRLANDA"
        tabPai(108) = "VGIS.VIRGENES BRITANICAS"
        tabPai(109) = "BVISLA BOUVET"
        tabPai(110) = "IMISLA DE MAN"
        tabPai(111) = "CXISLA NAVIDAD"
        tabPai(112) = "ISISLANDIA"
        tabPai(113) = "KYISLAS CAYMAN"
        tabPai(114) = "CCISLAS COCOS"
        tabPai(115) = "CKISLAS COOK"
        tabPai(116) = "FOISLAS FEROES"
        tabPai(117) = "HMISLAS HEARD E ISLAS MCDONALD"
        tabPai(118) = "FKISLAS MALVINAS"
        tabPai(119) = "IXISLAS MARIANAS DEL NORTE"
        tabPai(120) = "MHISLAS MARSHALL"
        tabPai(121) = "VIISLAS VIRGENES DE EE.UU."
        tabPai(122) = "ILISRAEL"
        tabPai(123) = "ITITALIA"
        tabPai(124) = "JMJAMAICA"
        tabPai(125) = "JPJAPON"
        tabPai(126) = "JEJERSEY"
        tabPai(127) = "JOJORDANIA"
        tabPai(128) = "KHKAMPUCHEA (CAMBOYA)"
        tabPai(129) = "KZKAZAJSTAN"
        tabPai(130) = "KEKENYA"
        tabPai(131) = "KGKIRGUIZISTAN"
        tabPai(132) = "KIKIRIBATI"
        tabPai(133) = "KWKUWAIT"
        tabPai(134) = "LALAOS"
        tabPai(135) = "LVLATVIA"
        tabPai(136) = "LSLESOTHO"
        tabPai(137) = "LBLIBANO"
        tabPai(138) = "LRLIBERIA"
        tabPai(139) = "LYLIBIA"
        tabPai(140) = "LILIETCHTENSTEIN"
        tabPai(141) = "LTLITUANIA"
        tabPai(142) = "LULUXEMBURGO"
        tabPai(143) = "MOMACAO"
        tabPai(144) = "MGMADAGASCAR"
        tabPai(145) = "MYMALASIA"
        tabPai(146) = "MWMALAWI"
        tabPai(147) = "MVMALDIVAS (ISLAS)"
        tabPai(148) = "MLMALI"
        tabPai(149) = "MTMALTA"
        tabPai(150) = "MAMARRUECOS"
        tabPai(151) = "MQMARTINICA"
        tabPai(152) = "MUMAURICIO"
        tabPai(153) = "MRMAURITANIA"
        tabPai(154) = "YTMAYOTTE"
        tabPai(155) = "MXMEXICO"
        tabPai(156) = "MDMOLDAVIA"
        tabPai(157) = "MCMONACO"
        tabPai(158) = "MNMONGOLI"
        tabPai(159) = "MEMONTENEGRO"
        tabPai(160) = "MSMONTSERRAT"
        tabPai(161) = "MZMOZAMBIQUE"
        tabPai(162) = "MMMYANMAR"
        tabPai(163) = "NANAMIBIA"
        tabPai(164) = "NRNAURU"
        tabPai(165) = "NPNEPAL"
        tabPai(166) = "NCNEW CALEDONIA"
        tabPai(167) = "NINICARAGUA"
        tabPai(168) = "NENIGER"
        tabPai(169) = "NGNIGERIA"
        tabPai(170) = "NUNIUE"
        tabPai(171) = "NFNORFOLK ISLA"
        tabPai(172) = "NONORUEGA"
        tabPai(173) = "NZNUEVA ZELANDA"
        tabPai(174) = "OMOMAN 649"
        tabPai(175) = "XNOTROS ORGANISMOS INTERNACIONALES"
        tabPai(176) = "NLPAISES BAJOS"
        tabPai(177) = "QUPAISES Y TERRITORIOS NO DETERMINADO"
        tabPai(178) = "PKPAKISTAN"
        tabPai(179) = "PWPALAOS"
        tabPai(180) = "PSPALESTINA"
        tabPai(181) = "PAPANAMA"
        tabPai(182) = "PGPAPUA-NUEVA GUINEA"
        tabPai(183) = "PYPARAGUAY"
        tabPai(184) = "PEPERU"
        tabPai(185) = "PNPITCAIRN"
        tabPai(186) = "PFPOLINESIA FRANCESA"
        tabPai(187) = "PLPOLONIA"
        tabPai(188) = "PTPORTUGAL"
        tabPai(189) = "PRPUERTO RICO"
        tabPai(190) = "QAQATAR"
        tabPai(191) = "GBREINO UNIDO"
        tabPai(192) = "CFREPUBLICA CENTRO AFRICANA"
        tabPai(193) = "XKREPUBLICA DE KOSOVO"
        tabPai(194) = "DOREPUBLICA DOMINICANA"
        tabPai(195) = "REREUNION"
        tabPai(196) = "RORUMANIA"
        tabPai(197) = "RURUSIA"
        tabPai(198) = "RWRWANDA"
        tabPai(199) = "PMS.PEDRO Y MIQUELON"
        tabPai(200) = "ASSAMOA AMERICANA"
        tabPai(201) = "WSSAMOA OCCIDENTAL"
        tabPai(202) = "KNSAN CRISTOBAL Y NEVIS"
        tabPai(203) = "SMSAN MARINO"
        tabPai(204) = "SXSAN MARTIN"
        tabPai(205) = "VCSAN VICENTE"
        tabPai(206) = "SHSANTA HELENA"
        tabPai(207) = "LCSANTA LUCIA"
        tabPai(208) = "SNSENEGAL"
        tabPai(209) = "RSSERBIA"
        tabPai(210) = "SCSEYCHELLES"
        tabPai(211) = "SLSIERRA LEONA"
        tabPai(212) = "SGSINGAPUR"
        tabPai(213) = "SYSIRIA"
        tabPai(214) = "SOSOMALIA"
        tabPai(215) = "LKSRI LANKA"
        tabPai(216) = "STSTO.TOME Y PRINCIPE"
        tabPai(217) = "ZASUDAFRICA"
        tabPai(218) = "SDSUDAN"
        tabPai(219) = "SESUECIA"
        tabPai(220) = "CHSUIZA"
        tabPai(221) = "SRSURINAM"
        tabPai(222) = "SZSWAZILAND"
        tabPai(223) = "TWTAIWAN"
        tabPai(224) = "TZTANZANIA"
        tabPai(225) = "XETARGET1"
        tabPai(226) = "TJTAYIKISTAN"
        tabPai(227) = "TDTCHAD"
        tabPai(228) = "IOTERRITORIO BRITANICO DEL OC.I."
        tabPai(229) = "THTHAILANDIA"
        tabPai(230) = "TFTIERRAS AUSTRALES FRANCESAS"
        tabPai(231) = "TLTIMOR ESTE"
        tabPai(232) = "TPTIMOR ESTE - TIMOR ORIENTAL"
        tabPai(233) = "TGTOGO"
        tabPai(234) = "TKTOKELAU"
        tabPai(235) = "TOTONGA"
        tabPai(236) = "TTTRINIDAD Y TOBAGO"
        tabPai(237) = "TNTUNEZ"
        tabPai(238) = "TMTURKEMENISTAN"
        tabPai(239) = "TRTURQUIA"
        tabPai(240) = "TVTUVALU"
        tabPai(241) = "UAUCRANIA"
        tabPai(242) = "UGUGANDA"
        tabPai(243) = "UYURUGUAY"
        tabPai(244) = "UZUZBEKISTAN"
        tabPai(245) = "VUVANUATU"
        tabPai(246) = "VEVENEZUELA"
        tabPai(247) = "VNVIETNAM"
        tabPai(248) = "YEYEMEN"
        tabPai(249) = "ZRZAIRE"
        tabPai(250) = "ZMZAMBIA"
        tabPai(251) = "ZWZIMBAWE"


    End Sub

    ''' <summary>
    ''' Finds the country name for a two-letter code and returns it padded or cut to 40 characters,
    ''' e.g. "ES" gives "ESPAÑA" plus 34 spaces.
    ''' </summary>
    Function Carga_Paises(ByVal PA As String) As String

        ' Carga los datos de los paises a partir del valor de Entrada (PA) de 2 digitos letras
        ' y devuelve los datos solicitados para imprimir (xpai)

        Dim i As Integer
        Dim p2 As String

        For i = 1 To 251
            ' The code is the first two characters of the entry, and the first matching entry
            ' wins.
            p2 = Mid(tabPai(i), 1, 2)
            If PA = p2 Then
                Carga_Paises = Trim(Mid(tabPai(i), 3)) & Space(100)
                Carga_Paises = Mid(Carga_Paises, 1, 40)
                Exit Function
            End If
        Next

        ' An unmatched code still returns 40 characters: four letters plus 36 spaces.
        Carga_Paises = "Nulo" & Space(36)

    End Function

    ''' <summary>
    ''' Computes two check digits as 98 minus the remainder mod 97 of NroCta followed by "142800",
    ''' returned as a two-character string.
    ''' </summary>
    Function DigitoControlIBAN(ByVal NroCta As String) As String

        Dim Resto4 As Long

        Dim Resto1 As Long
        Dim Resto2 As Long
        Dim Resto3 As Long

        Dim DigitoControl, CadenaOri As String

        Dim Bloque1, Bloque2, Bloque3, Bloque4 As String

        CadenaOri = NroCta & "142800"

        ' The blocks cover characters 1 to 29, that is a 20-character NroCta plus the six appended
        ' ones, and anything beyond is ignored.
        Bloque1 = Mid$(CadenaOri, 1, 9)
        Bloque2 = Mid$(CadenaOri, 10, 7)
        Bloque3 = Mid$(CadenaOri, 17, 7)
        Bloque4 = Mid$(CadenaOri, 24, 6)

        ' se procede al calculo del mod 97 en 3 bloques sucesivos

        Resto1 = Val(Bloque1) Mod 97
        ' The remainder is computed piecewise: each remainder (at most two digits) is placed in
        ' front of the next block, so every Val stays within nine digits and fits a Long.
        Resto2 = Val(Format$(Resto1, "") & Bloque2) Mod 97
        Resto3 = Val(Format$(Resto2, "") & Bloque3) Mod 97
        Resto4 = Val(Format$(Resto3, "") & Bloque4) Mod 97

        ' For example, a remainder of 96 gives "2", which the next step pads to "02". Results
        ' range from 02 to 98.
        DigitoControl = Format$(98 - Resto4, "")

        If Len(Trim$(DigitoControl)) = 1 Then
            DigitoControl = "0" & DigitoControl
        End If

        DigitoControlIBAN = DigitoControl


    End Function

    Private Sub frmEntrada_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The country table must be filled before Button1 calls Carga_Paises.
        llenar_paises()
    End Sub

End Class
