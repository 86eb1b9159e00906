' Arranque del programa y reglas de las que dependen los trabajos.
<TestFixture>
Public Class PruebasArranque

    <Test>
    Public Sub FrmPrincipal_SeCreaComoEnMain()
        Using f As New FrmPrincipal()
            Assert.AreEqual("FORMATO NTS alternativo", f.btnNts.Text)
            Assert.IsNotNull(f.btnNuevo.Image)
            Assert.AreEqual(8, f.dgv.Columns.Count)
        End Using
    End Sub

    <Test>
    Public Sub RespuestaNts_OkYRechazoDefinitivo()
        Assert.IsTrue(New RespuestaNts() With {.Http = 201, .DocId = "d", .UrlDocumento = "http://h/d"}.Ok)
        Assert.IsFalse(New RespuestaNts() With {.Http = 201, .UrlDocumento = "http://h/d"}.Ok)
        Assert.IsTrue(New RespuestaNts() With {.Http = 422}.RechazoDefinitivo)
        Assert.IsFalse(New RespuestaNts() With {.Http = 500}.RechazoDefinitivo)
    End Sub

End Class
