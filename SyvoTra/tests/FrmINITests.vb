Imports Xunit

''' <summary>frmINI as the program opens it, with no database behind it.</summary>
Public Class FrmINITests
  Implements IDisposable

  Public Sub New()
    ' With no ini, CargarIni leaves every value at "" or 0, which is what the first test expects
    ' in the fields.
    File.Delete(Ini)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    File.Delete(Ini)
  End Sub

  <Fact>
  Public Sub OpensWithTranslatedTextsAndImages_AndEmptyFieldsWithoutIni()
    Iniciar(Sub(frm)
              Assert.Equal("Configuración del TPV", frm.Text)
              Assert.Equal("Salir (Esc)", frm.pnbSalir.Text)
              Assert.Equal("Aceptar (F12)", frm.pnbAceptar.Text)
              Assert.Equal("Base Datos", frm.lbBase.Text)
              Assert.NotNull(frm.pnbSalir.ImageButton)
              Assert.NotNull(frm.pnbCabecera.Image)
              ' The joined texts are "" only if all four fields are empty.
              Assert.Equal("", frm.cbServidor.Text & frm.txUsuario.Text & frm.cbTiendas.Text & frm.cbCajas.Text)
            End Sub)
  End Sub

  <Fact>
  Public Sub FillsTheFieldsFromTheIni()
    ' BaseDeDatos names a database that is not there, so the store and till numbers are shown with
    ' nothing after " - ".
    File.WriteAllLines(Ini, {"[UltimaEmpresa]", "Servidor=localhost\SQLEXPRESS", "Usuario=sa", "Password=sa", "BaseDeDatos=NoExiste",
                             "[Tienda]", "NumeroDeTienda=1", "[Caja]", "NumeroDeCaja=2", "Resolucion=800x600"})
    Iniciar(Sub(frm)
              Assert.Equal("localhost\SQLEXPRESS", frm.cbServidor.Text)
              Assert.Equal("sa", frm.txUsuario.Text)
              Assert.Equal("sa", frm.txPassword.Text)
              Assert.Equal("NoExiste", frm.cbBases.Text)
              Assert.Equal("1 - ", frm.cbTiendas.Text)
              Assert.Equal("2 - ", frm.cbCajas.Text)
              ' The resolution is taken as saved, without the field being entered to list the
              ' display modes.
              Assert.Equal("800x600", frm.cbResolucion.Text)
            End Sub)
  End Sub

  <Fact>
  Public Sub ListsTheDisplayModeOnce()
    Iniciar(Sub(frm)
              Entrar(frm.cbResolucion)
              Dim sModo As String = Screen.PrimaryScreen.Bounds.Width & "x" & Screen.PrimaryScreen.Bounds.Height
              ' Several display modes can share one width and height; the list must hold the
              ' current "AnchoxAlto" exactly once, e.g. "1024x768" once, whatever other modes
              ' share that size.
              Assert.Equal(1, frm.cbResolucion.Properties.Items.Cast(Of Object).Count(Function(i) CStr(i) = sModo))
            End Sub)
  End Sub

  <Fact>
  Public Sub AcceptWithoutTillShowsAnError_AndSavesNothing()
    Dim frm As frmINI = Iniciar(Sub(f)
                                  f.cbTiendas.Text = "1 - Centro"
                                  ' F12 goes as a key-down message to the focused control, as a
                                  ' user's key press would.
                                  Pulsar(f, Keys.F12)
                                End Sub)
    Assert.Equal({"Debe indicar la tienda y la caja."}, Mensajes)
    Assert.False(File.Exists(Ini))
    ' Aceptar leaves DialogResult at None here, so Iniciar closes the form, and closing a form
    ' shown with ShowDialog sets Cancel.
    Assert.Equal(DialogResult.Cancel, frm.DialogResult)
  End Sub

  <Fact>
  Public Sub AcceptSavesEveryValue_AndClosesWithOK()
    Dim frm As frmINI = Iniciar(Sub(f)
                                  f.cbServidor.Text = "localhost\SQLEXPRESS"
                                  f.txUsuario.Text = "sa"
                                  f.txPassword.Text = "clave"
                                  f.cbBases.Text = "Ventas"
                                  f.cbTiendas.Text = "1 - Centro"
                                  f.cbCajas.Text = "2"
                                  f.cbResolucion.Text = "1024x768"
                                  f.pnbAceptar.PerformClick()
                                End Sub)
    ' OK is set by Aceptar itself, so Iniciar does not close the form a second time.
    Assert.Equal(DialogResult.OK, frm.DialogResult)
    Assert.Equal({"La configuración se ha guardado. Se usará la próxima vez que inicie el TPV."}, Mensajes)
    Assert.Equal({"[UltimaEmpresa]", "Servidor=localhost\SQLEXPRESS", "Usuario=sa", "Password=clave", "BaseDeDatos=Ventas",
                  "[Tienda]", "NumeroDeTienda=1", "[Caja]", "NumeroDeCaja=2", "Resolucion=1024x768"}, File.ReadAllLines(Ini))
  End Sub

  <Fact>
  Public Sub EscClosesWithCancel_AndSavesNothing()
    ' Esc sets Cancel before the test action ends, which is checked inside the action; the form is
    ' already hidden when Iniciar returns.
    Dim frm As frmINI = Iniciar(Sub(f)
                                  f.cbTiendas.Text = "1 - Centro"
                                  f.cbCajas.Text = "2 - Caja 2"
                                  Pulsar(f, Keys.Escape)
                                  Assert.Equal(DialogResult.Cancel, f.DialogResult)
                                End Sub)
    Assert.False(frm.Visible)
    Assert.False(File.Exists(Ini))
  End Sub

  <Fact>
  Public Sub ChangingAFieldClearsTheFieldsThatDependOnIt()
    Iniciar(Sub(frm)
              ' Every combo is given an item and shows it, so a cleared field shows both an empty
              ' text and an empty item list.
              For Each combo As DevExpress.XtraEditors.ComboBoxEdit In {frm.cbServidor, frm.cbBases, frm.cbTiendas, frm.cbCajas}
                combo.Properties.Items.Add("listado")
                combo.Text = "listado"
              Next
              frm.txUsuario.Text = "sa"
              ' Choosing a store clears the till field and its list but leaves the database, the
              ' field it depends on.
              frm.cbTiendas.Text = "1 - Centro"
              Assert.Equal("", frm.cbCajas.Text)
              Assert.Equal(0, frm.cbCajas.Properties.Items.Count)
              Assert.Equal("listado", frm.cbBases.Text)

              ' A new database clears the stores but not the login typed before it.
              frm.cbBases.Text = "Otra"
              Assert.Equal("", frm.cbTiendas.Text)
              Assert.Equal(0, frm.cbTiendas.Properties.Items.Count)
              Assert.Equal("sa", frm.txUsuario.Text)

              frm.cbBases.Properties.Items.Add("Otra")
              ' A new server clears the database, its list, the user and the password.
              frm.cbServidor.Text = "otro"
              Assert.Equal("", frm.cbBases.Text & frm.txUsuario.Text & frm.txPassword.Text)
              Assert.Equal(0, frm.cbBases.Properties.Items.Count)
            End Sub)
  End Sub

End Class
