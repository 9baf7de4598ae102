Imports VisualGest.Helpers

''' <summary>
''' Arranque y estado de la aplicación: los valores de GARSADEXTpvNet.ini, las traducciones y las
''' imágenes.
''' </summary>
Public Module Aplicacion

  Public bExisteIni As Boolean
  Public Server As String = ""
  Public Database As String = ""
  Public User As String = ""
  Public Pwd As String = ""
  Public intNumeroDeTienda As Integer
  Public intNumeroDeCaja As Integer
  Public Resolucion As String = ""
  Public EsPantallaTactil As Boolean
  Public resImagenes As New Imagenes

  Public Sub Main()
    CargarIni()
    Using frm As New frmINI
      frm.ShowDialog()
    End Using
  End Sub

  ''' <summary>
  ''' Lee GARSADEXTpvNet.ini de la carpeta del programa, con las secciones y claves que escribe frmINI.
  ''' </summary>
  Public Sub CargarIni()
    Dim sArch As String = Application.StartupPath & "\GARSADEXTpvNet.ini"
    Dim IniLectura As New IniFileIO(sArch)

    bExisteIni = File.Exists(sArch)
    Server = IniLectura.ReadString("UltimaEmpresa", "Servidor", "")
    User = IniLectura.ReadString("UltimaEmpresa", "Usuario", "")
    Pwd = IniLectura.ReadString("UltimaEmpresa", "Password", "")
    Database = IniLectura.ReadString("UltimaEmpresa", "BaseDeDatos", "")
    intNumeroDeTienda = IniLectura.ReadInteger("Tienda", "NumeroDeTienda", 0)
    intNumeroDeCaja = IniLectura.ReadInteger("Caja", "NumeroDeCaja", 0)
    Resolucion = IniLectura.ReadString("Caja", "Resolucion", "")
  End Sub

  ''' <summary>
  ''' El texto de la clave sClave del formulario sFormulario en Traducciones.ini, o la clave si no
  ''' está. Con bMostrarTecla se le añade la tecla sTecla entre paréntesis, en otra línea si
  ''' bSaltoLinea.
  ''' </summary>
  Public Function CadenaTraducida(ByVal sFormulario As String, ByVal sClave As String, Optional ByVal sTecla As String = "", Optional ByVal bSaltoLinea As Boolean = False, Optional ByVal bMostrarTecla As Boolean = False) As String
    Dim sTexto As String = New IniFileIO(My.Application.Info.DirectoryPath & "\Traducciones.ini").ReadString(sFormulario, sClave, sClave)

    If bMostrarTecla Then sTexto = sTexto & If(bSaltoLinea, vbCrLf, " ") & "(" & sTecla & ")"
    Return sTexto
  End Function

  ''' <summary>
  ''' Las imágenes de la aplicación, incrustadas en el ensamblado con su nombre de fichero.
  ''' </summary>
  Public Class Imagenes
    Public Function GetResource(ByVal sNombre As String) As Object
      Return Image.FromStream(GetType(Imagenes).Assembly.GetManifestResourceStream(sNombre))
    End Function
  End Class

End Module
