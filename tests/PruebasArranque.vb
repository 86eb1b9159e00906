' Arranque del programa y reglas de las que dependen los trabajos.
<TestFixture>
Public Class PruebasArranque

    <Test>
    Public Sub FrmPrincipal_ArrancaYListaLosViajesDeEjemplo()
        ' The path is read first so it can be compared with the status label, which begins by
        ' naming the database and the source.
        Dim ruta = System.Configuration.ConfigurationManager.AppSettings("AccessDbPath")
        Using f = BaseTemporal.Principal()
            ' The empty database shows the two sample trips; the undated row 0 shows "(futuro)"
            ' and column 7 names the usual format.
            Assert.AreEqual(2, f.dgv.Rows.Count)
            Assert.AreEqual("Harinas Leonesas SL", f.dgv.Rows(1).Cells(1).Value)
            Assert.AreEqual("[2 tramos] León → Salamanca", f.dgv.Rows(1).Cells(2).Value)
            Assert.AreEqual("(futuro)", f.dgv.Rows(0).Cells(3).Value)
            Assert.AreEqual("Habitual", f.dgv.Rows(0).Cells(7).Value)
            StringAssert.StartsWith("BD: " & ruta & "   |   Origen: APP_ESCRITORIO_ACCESS", f.lblEstado.Text)
        End Using
    End Sub

    <Test>
    Public Sub RespuestaNts_OkYRechazoDefinitivo()
        ' Ok needs a DocId as well as HTTP 201 and a URL; without DocId the same response is not
        ' Ok.
        Assert.IsTrue(New RespuestaNts() With {.Http = 201, .DocId = "d", .UrlDocumento = "http://h/d"}.Ok)
        Assert.IsFalse(New RespuestaNts() With {.Http = 201, .UrlDocumento = "http://h/d"}.Ok)
        ' A 422 counts as a final rejection, while a 500 does not.
        Assert.IsTrue(New RespuestaNts() With {.Http = 422}.RechazoDefinitivo)
        Assert.IsFalse(New RespuestaNts() With {.Http = 500}.RechazoDefinitivo)
    End Sub

End Class
