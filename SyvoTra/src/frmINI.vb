Option Strict On
Imports VisualGest.Win.Controls
Imports VisualGest.Helpers
Imports System.Data
Imports System.Data.SqlClient

Public Class frmINI

  ''' <summary>
  ''' Rellena un combo con los servidores de la red, para hacerlo, utiliza SMO, el se trae todos los
  ''' servidores de la red, los que lanzan ya el servicio SQKL, y el resto que se queda servidor local.
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CargarServidoresSQL()
    Dim drFila As DataRow
    Dim dtServidores As Data.DataTable
    Dim sValor As String

    Try

      dtServidores = Microsoft.SqlServer.Management.Smo.SmoApplication.EnumAvailableSqlServers(False)

      cbServidor.Properties.Items.Clear()

      For Each drFila In dtServidores.Rows
        If (Not drFila("Instance") Is DBNull.Value) And drFila("Instance").ToString.Length > 0 Then
          'Servidor con instancia
          sValor = drFila("Server").ToString & "\" & drFila("Instance").ToString
        Else
          'Servidor sin instancia puesta
          sValor = drFila("Server").ToString
        End If

        cbServidor.Properties.Items.Add(sValor)
      Next

    Catch ex As Exception
      MsgBox("Error conectando con servidores: " & ex.Message)
    End Try

  End Sub
  ''' <summary>
  ''' Esta función recoge todas las bases de datos que hay en el servidor informado. 
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CargarBDDSQL()
    Dim oDatabase As Microsoft.SqlServer.Management.Smo.Database
    Dim oServer As Microsoft.SqlServer.Management.Smo.Server

    If cbServidor.Text = "" Then Exit Sub
    Try
      'Elegimos el servidor
      oServer = New Microsoft.SqlServer.Management.Smo.Server
      oServer.ConnectionContext.ServerInstance = cbServidor.Text
      oServer.ConnectionContext.LoginSecure = False
      oServer.ConnectionContext.Login = txUsuario.Text
      oServer.ConnectionContext.Password = txPassword.Text
      oServer.ConnectionContext.Connect()

      For Each oDatabase In oServer.Databases
        If UCase(oDatabase.Name) <> "MASTER" Then
          cbBases.Properties.Items.Add(oDatabase.Name)
        End If
      Next

    Catch ex As Exception
      MsgBox("Error abriendo empresa " & ex.Message, MsgBoxStyle.Critical)
    End Try

  End Sub
  Private Sub PreparaLayout()

    txUsuario.Properties.TouchScreenKeyboard = Aplicacion.EsPantallaTactil
    txPassword.Properties.TouchScreenKeyboard = Aplicacion.EsPantallaTactil

    Me.Text = Aplicacion.CadenaTraducida(Me.Name, "FormText")

    pnbSalir.Text = Aplicacion.CadenaTraducida("Generico", "pnbSalir", "Esc", False, True)
    pnbAceptar.Text = Aplicacion.CadenaTraducida("Generico", "pnbAceptar", "F12", False, True)

    pnbSalir.ImageButton = CType(Aplicacion.resImagenes.GetResource("General.Salir.png"), Image)
    pnbAceptar.ImageButton = CType(Aplicacion.resImagenes.GetResource("General.Aceptar.png"), Image)
    pnbCabecera.Image = CType(Aplicacion.resImagenes.GetResource("48x48-ConfigurarINI.png"), Image)


    pnbCabecera.Text = Aplicacion.CadenaTraducida(Me.Name, "Cabecera")

    lbServidor.Text = Aplicacion.CadenaTraducida(Me.Name, "Servidor")
    lbBase.Text = Aplicacion.CadenaTraducida(Me.Name, "Base")
    lbCaja.Text = Aplicacion.CadenaTraducida(Me.Name, "Caja")
    lbPassword.Text = Aplicacion.CadenaTraducida(Me.Name, "Password")
    lbResolucion.Text = Aplicacion.CadenaTraducida(Me.Name, "Resolucion")
    lbSesion.Text = Aplicacion.CadenaTraducida(Me.Name, "Usuario")
    lbTienda.Text = Aplicacion.CadenaTraducida(Me.Name, "Tienda")

  End Sub

  ''' <summary>
  ''' Rellena el combo con las posibles resoluciones en las que se puede ejecutar tpv. Obtiene las resoluciones
  ''' que soporta el monitor
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CargarResolucion()
    Dim arrRes As ArrayList = New ArrayList
    Dim Mode As New Constantes.DEVMODE
    Dim intI As Integer = -1

    While Constantes.EnumDisplaySettings(0, intI, Mode)
      If Not Constantes.CompareSettings(Mode, arrRes) Then
        cbResolucion.Properties.Items.Add(Mode.dmPelsWidth & "x" & Mode.dmPelsHeight)
        arrRes.Add(Mode.dmPelsWidth & "x" & Mode.dmPelsHeight)
      End If
      intI = intI + 1
    End While
    arrRes.Clear()
  End Sub
  ''' <summary>
  ''' Rellena el combo cbTiendas con los datos de las tiendas contenidas en la base de datos.
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CargarTiendas()
    Dim SqlDR As SqlDataReader
    Dim SqlCmd As SqlCommand
    Dim SqlConnection As SqlConnection
    Dim StrSql As String = "SELECT NumeroDeTienda,Nombre FROM Tiendas"
    Dim Conexion As String
    Dim ex As Exception

    If cbBases.Text = "" Then Exit Sub


    Conexion = "Initial Catalog=" & cbBases.Text & ";Data Source=" & cbServidor.Text & _
     ";User Id=" & txUsuario.Text & ";Pwd=" & txPassword.Text

    SqlConnection = New SqlConnection(Conexion)
    SqlCmd = New SqlCommand(StrSql, SqlConnection)
    Try
      SqlConnection.Open()
    Catch ex
      Exit Sub
    End Try
    Try
      SqlDR = SqlCmd.ExecuteReader()
      Do While SqlDR.Read
        cbTiendas.Properties.Items.Add(SqlDR.GetInt32(0) & " - " & SqlDR.GetString(1))
      Loop
      SqlDR.Close()
    Catch ex
      cbTiendas.Text = ""
      SqlConnection.Close()
      Exit Sub
    End Try
    SqlConnection.Close()
  End Sub
  ''' <summary>
  ''' Retorna el nombre de la caja actual, la que está cañeada en el ini, esta deberá estar en la base datos
  ''' seleccionada en el combo cbCajas
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function NombreCaja() As String
    Dim SqlCmd As SqlCommand
    Dim SqlConnection As SqlConnection
    Dim StrSql As String = "SELECT NombreCaja FROM Cajas WHERE NumeroDeTienda=" & Aplicacion.intNumeroDeTienda & " AND NumeroDeCaja=" & Aplicacion.intNumeroDeCaja
    Dim Conexion As String
    Dim sNombre As String
    Dim ex As Exception

    Conexion = "Initial Catalog=" & cbBases.Text & ";Data Source=" & cbServidor.Text & _
     ";User Id=" & txUsuario.Text & ";Pwd=" & txPassword.Text

    SqlConnection = New SqlConnection(Conexion)
    SqlCmd = New SqlCommand(StrSql, SqlConnection)
    Try
      SqlConnection.Open()
      sNombre = CStr(SqlCmd.ExecuteScalar())
      SqlConnection.Close()
      NombreCaja = sNombre
    Catch ex
      NombreCaja = ""
    End Try
  End Function
  ''' <summary>
  ''' Retorna el nombre de la tienda actual, la que está cañeda en el ini, esta deberá estar en la base datos
  ''' seleccionada en el combo cbTiendas
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function NombreTienda() As String
    Dim SqlCmd As SqlCommand
    Dim SqlConnection As SqlConnection
    Dim StrSql As String = "SELECT Nombre FROM Tiendas WHERE NumeroDeTienda=" & Aplicacion.intNumeroDeTienda
    Dim Conexion As String
    Dim sNombre As String
    Dim ex As Exception

    Conexion = "Initial Catalog=" & cbBases.Text & ";Data Source=" & cbServidor.Text & _
     ";User Id=" & txUsuario.Text & ";Pwd=" & txPassword.Text

    SqlConnection = New SqlConnection(Conexion)
    SqlCmd = New SqlCommand(StrSql, SqlConnection)
    Try
      SqlConnection.Open()
      sNombre = CStr(SqlCmd.ExecuteScalar())
      SqlConnection.Close()
      NombreTienda = sNombre
    Catch ex
      NombreTienda = ""
    End Try
  End Function
  ''' <summary>
  ''' Carga las cajas que contenga la tienda seleccionada en el combo cbTiendas, cargandolas en el combo
  ''' cbCajas.
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub CargarCajas()
    Dim SqlDR As SqlDataReader
    Dim SqlCmd As SqlCommand
    Dim SqlConnection As SqlConnection
    Dim StrSql As String = "SELECT NumeroDeCaja,NombreCaja FROM Cajas WHERE NumeroDeTienda="
    Dim Conexion As String
    Dim ex As Exception
    Dim sTienda As String

    If cbTiendas.Text = "" Then Exit Sub

    sTienda = Split(cbTiendas.Text, "-")(0)
    StrSql = StrSql & "@NumeroDeTienda"


    Conexion = "Initial Catalog=" & cbBases.Text & ";Data Source=" & cbServidor.Text & _
     ";User Id=" & txUsuario.Text & ";Pwd=" & txPassword.Text

    SqlConnection = New SqlConnection(Conexion)
    SqlCmd = New SqlCommand(StrSql, SqlConnection)
    SqlCmd.Parameters.AddWithValue("@NumeroDeTienda", sTienda)
    Try
      SqlConnection.Open()
    Catch ex
      MsgBox(ex.Message)
      Exit Sub
    End Try
    Try
      SqlDR = SqlCmd.ExecuteReader()
      Do While SqlDR.Read
        cbCajas.Properties.Items.Add(SqlDR.GetInt16(0) & " - " & SqlDR.GetString(1))
      Loop
      SqlDR.Close()
    Catch ex
      cbCajas.Text = ""
      SqlConnection.Close()
      Exit Sub
    End Try
    SqlConnection.Close()
  End Sub
  Private Sub CargarValores()
    If Aplicacion.bExisteIni Then
      cbServidor.Text = Aplicacion.Server
      cbBases.Text = Aplicacion.Database
      txPassword.Text = Aplicacion.Pwd
      txUsuario.Text = Aplicacion.User
      cbTiendas.Text = Aplicacion.intNumeroDeTienda & " - " & NombreTienda()
      cbCajas.Text = Aplicacion.intNumeroDeCaja & " - " & NombreCaja()
      cbResolucion.Text = Aplicacion.Resolucion
    Else
      cbServidor.Properties.Items.Clear()
      cbBases.Properties.Items.Clear()
      cbTiendas.Properties.Items.Clear()
      cbCajas.Properties.Items.Clear()
      cbServidor.Text = ""
      cbBases.Text = ""
      txPassword.Text = ""
      txUsuario.Text = ""
      cbTiendas.Text = ""
      cbCajas.Text = ""
    End If
  End Sub
  Private Function ProcesaTecla(ByVal sender As Object, ByVal Key As System.Windows.Forms.Keys) As Boolean
    Dim bFuncion As Boolean = True
    Dim IniEscritura As IniFileIO
    Dim sArch As String

    Select Case Key
      Case Keys.F12
        'Pulsado OK, presimanente.
        'compruebo que haya insertado una caja, son los únicos datos obligatorios.
        If cbTiendas.Text = "" Or cbCajas.Text = "" Then
          DevExpress.XtraEditors.XtraMessageBox.Show(Aplicacion.CadenaTraducida(Me.Name, "msg.TiendaCaja"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
          sArch = Application.StartupPath & "\GARSADEXTpvNet.ini"
          IniEscritura = New IniFileIO(sArch)
          IniEscritura.WriteString("UltimaEmpresa", "Servidor", cbServidor.Text)
          IniEscritura.WriteString("UltimaEmpresa", "Usuario", txUsuario.Text)
          IniEscritura.WriteString("UltimaEmpresa", "Password", txPassword.Text)
          IniEscritura.WriteString("UltimaEmpresa", "BaseDeDatos", cbBases.Text)
          IniEscritura.WriteInteger("Tienda", "NumeroDeTienda", CInt(Split(cbTiendas.Text, "-")(0)))
          IniEscritura.WriteInteger("Caja", "NumeroDeCaja", CInt(Split(cbCajas.Text, "-")(0)))
          IniEscritura.WriteString("Caja", "Resolucion", cbResolucion.Text)
          DevExpress.XtraEditors.XtraMessageBox.Show(Aplicacion.CadenaTraducida(Me.Name, "msg.Aviso"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

          Me.DialogResult = System.Windows.Forms.DialogResult.OK

        End If

      Case Keys.Escape
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Case Else
        bFuncion = False
    End Select
    Return bFuncion
  End Function

  Private Sub frmINI_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    e.Handled = ProcesaTecla(sender, e.KeyData)
  End Sub

  Private Sub frmINI_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    PreparaLayout()
    CargarValores()
  End Sub

  Private Sub pnbAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnbAceptar.Click
    ProcesaTecla(sender, Keys.F12)
  End Sub

  Private Sub pnbSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnbSalir.Click
    ProcesaTecla(sender, Keys.Escape)
  End Sub
  ''' <summary>
  ''' Si se cambia el valor en el combo servidor, limpio todos los valores del resto de los combos, y obligo a
  ''' recargarlos
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub cbServidor_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbServidor.TextChanged

    If cbServidor.Properties.Items.Count > 0 Then

      'hay valores en el combo hay que limpiarlo y obligar a cargar otro.
      cbBases.Properties.Items.Clear()
      cbTiendas.Properties.Items.Clear()
      cbCajas.Properties.Items.Clear()

      cbBases.Text = ""
      txPassword.Text = ""
      txUsuario.Text = ""
      cbTiendas.Text = ""
      cbCajas.Text = ""

    End If

  End Sub
  ''' <summary>
  ''' Si se cambia el valor en el combo tiendas, limpio todos los valores del combo cbCajas, y obligo a
  ''' recargarlos. 
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub cbTiendas_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTiendas.TextChanged

    If cbTiendas.Properties.Items.Count > 0 Then

      'hay valores en el combo hay que limpiarlo y obligar a cargar otro.
      cbCajas.Properties.Items.Clear()
      cbCajas.Text = ""

    End If

  End Sub

  Private Sub cbBases_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbBases.TextChanged

    If cbBases.Properties.Items.Count > 0 Then

      'hay valores en el combo hay que limpiarlo y obligar a cargar otro.
      cbTiendas.Properties.Items.Clear()
      cbCajas.Properties.Items.Clear()
      cbTiendas.Text = ""
      cbCajas.Text = ""

    End If
  End Sub

  Private Sub cbServidor_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbServidor.Enter

    If cbServidor.Properties.Items.Count = 0 Then
      Call CargarServidoresSQL()
    End If

  End Sub

  Private Sub cbBases_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbBases.Enter

    If cbBases.Properties.Items.Count = 0 Then
      Call CargarBDDSQL()
    End If

  End Sub

  Private Sub cbTiendas_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbTiendas.Enter
    If cbTiendas.Properties.Items.Count = 0 Then
      Call CargarTiendas()
    End If
  End Sub

  Private Sub cbCajas_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCajas.Enter
    If cbCajas.Properties.Items.Count = 0 Then
      Call CargarCajas()
    End If
  End Sub

  Private Sub cbResolucion_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbResolucion.Enter
    If cbResolucion.Properties.Items.Count = 0 Then
      Call CargarResolucion()
    End If
  End Sub
End Class
