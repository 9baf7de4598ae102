Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Smo
Imports Xunit

''' <summary>
''' frmINI's server, database, store and till fields, and the names it shows for the saved store and
''' till, against the SQL Server stand-in that the test command starts; each test attaches its own
''' small database.
''' </summary>
Public Class FrmINIBaseDeDatosTests
  Implements IDisposable

  ''' <summary>
  ''' Each test class instance connects to this named instance with a SQL login; Conectar types the
  ''' same server and login into frmINI, so the form and the setup see the same databases.
  ''' </summary>
  Const Servidor As String = "localhost\SQLEXPRESS"
  ''' <summary>
  ''' xUnit builds a new instance for every test, so each test gets its own database name: "Tpv"
  ''' plus the first 8 of the 32 hex digits of a new GUID.
  ''' </summary>
  Private ReadOnly sBase As String = "Tpv" & Guid.NewGuid().ToString("N").Substring(0, 8)

  Public Sub New()
    ' Starts without GARSADEXTpvNet.ini so that frmINI's fields come only from what each test
    ' types or writes.
    File.Delete(Ini)
    Dim sCarpeta As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), sBase)).FullName
    File.WriteAllBytes(Path.Combine(sCarpeta, sBase & ".mdf"), New Byte() {})
    Dim oServer As New Server
    oServer.ConnectionContext.ServerInstance = Servidor
    oServer.ConnectionContext.LoginSecure = False
    oServer.ConnectionContext.Login = "sa"
    oServer.ConnectionContext.Password = "sa"
    oServer.ConnectionContext.Connect()
    ' The file path is rebuilt with backslashes only, since the temp folder from Path.GetTempPath
    ' may use forward slashes and "\" is joined after it.
    oServer.AttachDatabase(sBase, New StringCollection From {sCarpeta.Replace("/", "\") & "\" & sBase & ".mdf"})
    oServer.ConnectionContext.Disconnect()
    Using SqlConnection As New SqlConnection("Initial Catalog=" & sBase & ";Data Source=" & Servidor & ";User Id=sa;Pwd=sa")
      SqlConnection.Open()
      ' Store 1 has tills 1 and 2 and store 2 has one till; the list and name assertions below are
      ' built from exactly these rows.
      For Each StrSql As String In {"CREATE TABLE Tiendas (NumeroDeTienda INT, Nombre NVARCHAR(50))",
                                    "CREATE TABLE Cajas (NumeroDeTienda INT, NumeroDeCaja SMALLINT, NombreCaja NVARCHAR(50))",
                                    "INSERT INTO Tiendas VALUES (1, 'Centro'), (2, 'Puerto')",
                                    "INSERT INTO Cajas VALUES (1, 1, 'Caja 1'), (1, 2, 'Caja 2'), (2, 1, 'Caja Puerto')"}
        Call New SqlCommand(StrSql, SqlConnection).ExecuteNonQuery()
      Next
    End Using
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Removes the ini that ShowsTheSavedStoreAndTillWithTheirNames writes, so the next test opens
    ' frmINI without saved values.
    File.Delete(Ini)
  End Sub

  ''' <summary>Server, login and database typed in, as a user does before the store field.</summary>
  Private Sub Conectar(ByVal frm As frmINI, Optional ByVal sPassword As String = "sa")
    frm.cbServidor.Text = Servidor
    frm.txUsuario.Text = "sa"
    frm.txPassword.Text = sPassword
  End Sub

  Private Shared Function Lista(ByVal combo As DevExpress.XtraEditors.ComboBoxEdit) As String()
    ' Items come back as strings in list order, so Assert.Equal also checks the order in which
    ' frmINI filled the combo.
    Return combo.Properties.Items.Cast(Of Object).Select(Function(i) CStr(i)).ToArray()
  End Function

  <Fact>
  Public Sub EnteringTheServerFieldListsTheServer()
    Iniciar(Sub(frm)
              Entrar(frm.cbServidor)
              Assert.Equal({Servidor}, Lista(frm.cbServidor))
            End Sub)
  End Sub

  <Fact>
  Public Sub EnteringTheDatabaseFieldListsTheDatabasesButMaster()
    Iniciar(Sub(frm)
              ' The database list is read from the server with the login in the fields, so they
              ' must be filled before the field is entered.
              Conectar(frm)
              Entrar(frm.cbBases)
              Assert.Contains(sBase, Lista(frm.cbBases))
              Assert.DoesNotContain("master", Lista(frm.cbBases))
            End Sub)
  End Sub

  <Fact>
  Public Sub TheDatabaseFieldWithAWrongPasswordShowsTheErrorAndGoesOn()
    Dim frm As frmINI = Iniciar(Sub(f)
                                  Conectar(f, "mala")
                                  Entrar(f.cbBases)
                                  ' With the login refused, the list stays empty and the form
                                  ' stays open; the error box is closed by Iniciar's timer, and
                                  ' its text is checked only once Iniciar has returned.
                                  Assert.Empty(Lista(f.cbBases))
                                  Assert.True(f.Visible)
                                End Sub)
    Assert.StartsWith("Error abriendo empresa Login failed", Mensajes.Single())
  End Sub

  <Fact>
  Public Sub EnteringTheStoreFieldListsTheStores()
    Iniciar(Sub(frm)
              Conectar(frm)
              frm.cbBases.Text = sBase
              Entrar(frm.cbTiendas)
              ' Each entry is the store number, " - " and the store name, in number order.
              Assert.Equal({"1 - Centro", "2 - Puerto"}, Lista(frm.cbTiendas))
            End Sub)
  End Sub

  <Fact>
  Public Sub EnteringTheTillFieldListsTheTillsOfTheStore()
    Iniciar(Sub(frm)
              Conectar(frm)
              frm.cbBases.Text = sBase
              frm.cbTiendas.Text = "1 - Centro"
              Entrar(frm.cbCajas)
              Assert.Equal({"1 - Caja 1", "2 - Caja 2"}, Lista(frm.cbCajas))

              ' Focus must leave cbCajas and come back for its Enter event to fire again; typing
              ' just "2" is enough for the till list to follow store 2.
              Entrar(frm.cbTiendas)
              frm.cbTiendas.Text = "2"
              Entrar(frm.cbCajas)
              Assert.Equal({"1 - Caja Puerto"}, Lista(frm.cbCajas))
            End Sub)
  End Sub

  <Fact>
  Public Sub ShowsTheSavedStoreAndTillWithTheirNames()
    ' Store 1 and till 2 are saved, and the database exists, so frmINI can add their names: "1 -
    ' Centro" and "2 - Caja 2", unlike the "1 - " and "2 - " that FrmINITests gets with a database
    ' that does not exist.
    File.WriteAllLines(Ini, {"[UltimaEmpresa]", "Servidor=" & Servidor, "Usuario=sa", "Password=sa", "BaseDeDatos=" & sBase,
                             "[Tienda]", "NumeroDeTienda=1", "[Caja]", "NumeroDeCaja=2", "Resolucion=1024x768"})
    Iniciar(Sub(frm)
              Assert.Equal("1 - Centro", frm.cbTiendas.Text)
              Assert.Equal("2 - Caja 2", frm.cbCajas.Text)
            End Sub)
  End Sub

End Class
