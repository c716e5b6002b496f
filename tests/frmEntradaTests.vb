Imports System.IO
Imports System.Reflection
Imports Convertir_BBDD_Synolia_Internacional_a_ASCII
Imports Mono.Data.Sqlite
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test drives a real frmEntrada window. Pulsar closes every open form except the one it was
''' given, so tests running in parallel would close each other's windows; the assembly attribute
''' above prevents that.
''' </summary>
Public Class frmEntradaTests

    ' Clicks the control as a user would. Meanwhile a Timer closes every window that the click
    ' opens: the file dialog, after setting archivo as its file name unless it is Nothing (that
    ' is Cancel), and the message boxes.
    Private Shared Sub Pulsar(ventana As frmEntrada, control As String, Optional archivo As String = Nothing)
        ' The Tick handler still runs while the click's handler is blocked in a modal dialog or
        ' message box, so it can close that window. Only then do the click handlers return and let
        ' Invoke finish.
        Using reloj As New Timer With {.Interval = 200}
            AddHandler reloj.Tick,
                Sub()
                    ' ToList takes a copy first, because closing a form removes it from
                    ' Application.OpenForms while the loop is still running.
                    For Each abierta As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        If abierta IsNot ventana Then
                            ' The file name is written into the form's own dialog just before it
                            ' is closed, so the form reads archivo once the dialog returns.
                            If archivo IsNot Nothing Then ventana.CajaComunOpen.FileName = archivo
                            abierta.Close()
                        End If
                    Next
                End Sub
            reloj.Start()
            ' OnClick is protected, so it is reached through reflection. It raises the control's
            ' Click handlers as a real click would, even though the control never receives focus.
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ventana.Controls(control), {EventArgs.Empty})
        End Using
    End Sub

    Private Shared Function Filas(ventana As frmEntrada) As ListView.ListViewItemCollection
        ' The lookup is by name in the form's Controls, so ListView1 must be a direct child of the
        ' form.
        Return CType(ventana.Controls("ListView1"), ListView).Items
    End Function

    Private Shared Function RutaNueva(archivo As String) As String
        ' Each call creates a new random folder, so tests never share files, and the exported .txt
        ' ends up beside its database.
        Return Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName, archivo)
    End Function

    ' A database made from the README's example script, opened by clicking the picture.
    Private Shared Function AbrirEjemplo(ventana As frmEntrada) As String
        Dim datos = RutaNueva("datos.mcr")
        Using conexion As New SqliteConnection("Data Source=" & datos)
            conexion.Open()
            ' The script is read from the test output folder and run as one batch to create and
            ' fill the tables.
            Using orden As New SqliteCommand(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ejemplo.sql")), conexion)
                orden.ExecuteNonQuery()
            End Using
        End Using
        Pulsar(ventana, "Image1", datos)
        Return datos
    End Function

    <Fact>
    Sub LaVentanaArrancaConSuTablaDePaises()
        Using ventana As New frmEntrada
            ventana.Show()
            Assert.Equal("Convertir BBDD Synolia Internacional a ASCII", ventana.Text)
            Assert.NotNull(ventana.Image1.Image)
            Assert.NotNull(ventana.Icon)
            ' Country names come back padded to 40 characters, and a code missing from the table
            ' gives "Nulo".
            Assert.Equal("ESPAÑA".PadRight(40), ventana.Carga_Paises("ES"))
            Assert.Equal("Nulo".PadRight(40), ventana.Carga_Paises("ZZ"))
        End Using
    End Sub

    <Fact>
    Sub DigitoControlIBANDeUnaCuentaEspanola()
        Using ventana As New frmEntrada
            ' "91" matches the check digits of ES9121000418450200051332, the IBAN of the Spanish
            ' account in row A002.
            Assert.Equal("91", ventana.DigitoControlIBAN("21000418450200051332"))
            Assert.Equal("03", ventana.DigitoControlIBAN("21000418450200050006"))
        End Using
    End Sub

    <Fact>
    Sub AbrirUnaBaseDaUnaFilaPorBeneficiario()
        Using ventana As New frmEntrada
            ventana.Show()
            AbrirEjemplo(ventana)
            ' Each row becomes an array made of its item text plus every subitem's text, trimmed
            ' of padding.
            Dim textos = Filas(ventana).Cast(Of ListViewItem)().
                Select(Function(fila) fila.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(celda) celda.Text.Trim()).ToArray()).ToList()
            ' Sorted by reference; the zero and the blank accounts are skipped, and of the five
            ' others only the first four are kept.
            Assert.Equal({"", "", "A002", "Dupont Anne", "Rue de Paris 2", "75001", "Paris",
                          "FR", "FR1420041010050500013M02606", "PSSTFRPPXXX", "DE", "DE89370400440532013000", "COBADEFFXXX",
                          "ES", "ES9121000418450200051332", "CAIXESBBXXX", "ZZ", "GB29NWBK60161331926819", "NWBKZZ2LXXX",
                          "1", "", "anne@example.com"}, textos(0))
            Assert.Equal({"", "", "B001", "Rossi Mario", "Via Roma 1", "00100", "Roma",
                          "IT", "IT60X0542811101000000123456", "BPMOITM1XXX", "", "CH9300762011623852957", "", "", "", "", "", "", "",
                          "3", "mario@example.com", ""}, textos(1))
            Assert.Equal(2, textos.Count)

            ' Cancel in the dialog does not open the previous file again.
            Pulsar(ventana, "Image1")
            ' Cancelling leaves the database name empty rather than keeping the file opened
            ' before.
            Assert.Equal("", ventana.NombreBaseDatos)
        End Using
    End Sub

    <Fact>
    Sub ExportarEscribeUnaLineaFijaPorFila()
        Using ventana As New frmEntrada
            ventana.Show()
            ' Before any database is open the button only reports that it cannot write the file.
            Pulsar(ventana, "Button1")
            Dim datos = AbrirEjemplo(ventana)
            Pulsar(ventana, "Button1")

            ' The export is written beside the database with the extension changed to .txt, so it
            ' is read back in the same default encoding.
            Dim lineas = File.ReadAllLines(Path.ChangeExtension(datos, "txt"), Text.Encoding.Default)
            Assert.StartsWith("Referencia   Nombre de beneficiario", lineas(0))
            Assert.StartsWith("------------ ----------", lineas(1))
            Assert.Equal(4, lineas.Length)
            Assert.All(lineas.Skip(2), Sub(linea) Assert.Equal(836, linea.Length))
            Assert.Equal("A002         Dupont Anne", lineas(2).Substring(0, 24))
            ' Each account takes a 100-character block: 40 for the country name, " FR", 11 spaces,
            ' 34 for the IBAN, and " " plus the 11-character SWIFT. The blocks are one space
            ' apart, so they start at 208, 309, 410 and 511.
            Assert.Equal("FRANCIA".PadRight(40) & " FR" & Space(11) & "FR1420041010050500013M02606".PadRight(34) & " PSSTFRPPXXX",
                         lineas(2).Substring(208, 100))
            Assert.Equal("Nulo".PadRight(40) & " ZZ", lineas(2).Substring(511, 43))
            Assert.EndsWith("A002        ET ", lineas(2))
            ' An account with no SWIFT keeps its 100-character block, with a blank country code.
            Assert.Equal("Nulo".PadRight(40) & Space(14) & "CH9300762011623852957".PadRight(34) & Space(12), lineas(3).Substring(309, 100))
            ' Rossi has only two accounts, so his third block is all spaces.
            Assert.Equal(Space(100), lineas(3).Substring(410, 100))
            Assert.EndsWith("B001        IT ", lineas(3))
        End Using
    End Sub

    <Fact>
    Sub UnaBaseQueNoSeAbreNoCargaNada()
        Dim falta = RutaNueva("falta.mcr")
        Dim sinTablas = RutaNueva("vacia.mcr")
        File.WriteAllText(sinTablas, "")
        ' One file does not exist and the other is empty with no tables. In both cases sflag stays
        ' False and no rows load.
        For Each datos In {falta, sinTablas}
            Using ventana As New frmEntrada
                ventana.Show()
                Pulsar(ventana, "Image1", datos)
                Assert.False(ventana.sflag)
                Assert.Empty(Filas(ventana))
            End Using
        Next
        ' The connection string asks SQLite to fail when the file is missing, so trying to open it
        ' does not create the file.
        Assert.False(File.Exists(falta))
    End Sub
End Class
