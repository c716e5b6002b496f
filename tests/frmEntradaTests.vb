Imports Convertir_BBDD_Synolia_Internacional_a_ASCII
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class frmEntradaTests

    <Fact>
    Sub LaVentanaArrancaConSuTablaDePaises()
        Using ventana As New frmEntrada
            ventana.Show()
            Assert.Equal("Convertir BBDD Synolia Internacional a ASCII", ventana.Text)
            Assert.NotNull(ventana.Image1.Image)
            Assert.NotNull(ventana.Icon)
            Assert.Equal("ESPAÑA".PadRight(40), ventana.Carga_Paises("ES"))
            Assert.Equal("Nulo".PadRight(40), ventana.Carga_Paises("ZZ"))
        End Using
    End Sub

    <Fact>
    Sub DigitoControlIBANDeUnaCuentaEspanola()
        Using ventana As New frmEntrada
            Assert.Equal("91", ventana.DigitoControlIBAN("21000418450200051332"))
            Assert.Equal("03", ventana.DigitoControlIBAN("21000418450200050006"))
        End Using
    End Sub
End Class
