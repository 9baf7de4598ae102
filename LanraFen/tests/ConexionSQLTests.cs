/*
 * Each test gets its own uniquely named temp folder and its own database names, so tests do not
 * collide with each other or with earlier runs. Databases are made by attaching empty .mdf files
 * through AdjuntarBase, and the results are read back through BasesSQL (the list of names) and
 * PathBase (the folder). ConexionSQL reports success as an empty string and failure as text
 * starting with "#Error", so the assertions compare strings rather than catch exceptions. Some
 * tests open their own SqlConnection with Pooling=false to write rows or to hold a session open.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using LanraFen;
using Xunit;

/// <summary>
/// Drives ConexionSQL as a caller does, against the SQL Server stand-in that the test command
/// starts (localhost\SQLEXPRESS, login sa/sa) on this machine.
/// </summary>
public class ConexionSQLTests
{
    /// <summary>
    /// Servidor must match, letter for letter, the name that ServidoresSQL reports, because the
    /// first test compares the two exactly.
    /// </summary>
    const string Servidor = @"localhost\SQLEXPRESS", Usuario = "sa", Pass = "sa";
    readonly IConexionSQL conexion = new ConexionSQL();
    /// <summary>
    /// xUnit builds a new instance of the class for each test, so every test gets a fresh folder.
    /// The "N" format gives 32 hex digits with no hyphens.
    /// </summary>
    readonly string carpeta = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "lanrafen-" + Guid.NewGuid().ToString("N"))).FullName;

    /// <summary>The Windows-style path, as callers give it to SQL Server, of a file in the test's folder.</summary>
    string Ruta(string fichero) => carpeta.Replace('/', '\\') + @"\" + fichero;

    /// <summary>Makes an empty data file (and its log) and attaches it under a new name.</summary>
    string Adjuntar(bool conLog = true)
    {
        // Eight hex digits keep names unique between tests and runs, for example "Ventas3f2a9c1b".
        string nombre = "Ventas" + Guid.NewGuid().ToString("N").Substring(0, 8);
        File.WriteAllBytes(Path.Combine(carpeta, nombre + ".mdf"), new byte[0]);
        if (conLog)
            File.WriteAllBytes(Path.Combine(carpeta, nombre + "_log.ldf"), new byte[0]);
        // No name is passed, so the database is named after the file, which the returned name
        // relies on.
        Assert.Equal("", conexion.AdjuntarBase(Ruta(nombre + ".mdf"), Servidor, Usuario, Pass));
        return nombre;
    }

    /// <summary>
    /// BasesSQL joins the database names with commas, so splitting gives one entry per database.
    /// </summary>
    string[] Bases() => conexion.BasesSQL(Servidor, Usuario, Pass).Split(',');

    [Fact]
    public void ServidoresSQL_ListsTheServerByTheNameThatConnects()
    {
        // Single throws unless exactly one server is found, so this test also requires that
        // exactly one instance is visible.
        string servidor = conexion.ServidoresSQL().Split(',').Single();
        Assert.Equal(Servidor, servidor);
        Assert.Contains("master", conexion.BasesSQL(servidor, Usuario, Pass).Split(','));
    }

    [Fact]
    public void BasesCount_CountsEveryDatabase()
    {
        Adjuntar();
        Assert.Equal(Bases().Length, conexion.BasesCount(Servidor, Usuario, Pass));
        // A bad password gives 0 rather than error text, since BasesCount returns a number.
        Assert.Equal(0, conexion.BasesCount(Servidor, Usuario, "mala"));
    }

    [Fact]
    public void AdjuntarBase_NamesTheDatabaseAfterItsFile_AndPathBaseGivesItsFolder()
    {
        string nombre = Adjuntar();
        Assert.Contains(nombre, Bases());
        // PathBase gives the folder with backslashes and no trailing separator, so the expected
        // value is the test folder converted the same way.
        Assert.Equal(carpeta.Replace('/', '\\'), conexion.PathBase(Servidor, nombre, Usuario, Pass));
    }

    [Fact]
    public void AdjuntarBase_TakesTheGivenName_AndWorksWithoutALogFile()
    {
        File.WriteAllBytes(Path.Combine(carpeta, "Datos.mdf"), new byte[0]);
        string nombre = "Otra" + Guid.NewGuid().ToString("N").Substring(0, 8);
        Assert.Equal("", conexion.AdjuntarBase(Ruta("Datos.mdf"), Servidor, Usuario, Pass, nombre));
        Assert.Contains(nombre, Bases());
        // Attaching again under a name already in use fails, and the failure comes back as text.
        Assert.StartsWith("#Error adjuntando base", conexion.AdjuntarBase(Ruta("Datos.mdf"), Servidor, Usuario, Pass, nombre));
    }

    [Fact]
    public void SepararBase_EndsItsSessionsThenDetaches_AndTheFileAttachesAgain()
    {
        string nombre = Adjuntar();
        // The session stays open, not disposed, so SepararBase has to end it before it can detach;
        // the failing command at 114 shows it was killed.
        var sesion = new SqlConnection($"Data Source={Servidor};Initial Catalog={nombre};User ID={Usuario};Password={Pass};Pooling=false");
        sesion.Open();
        Assert.Equal("", conexion.SepararBase(nombre, Servidor, Usuario, Pass));
        Assert.DoesNotContain(nombre, Bases());
        Assert.ThrowsAny<Exception>(() => new SqlCommand("SELECT 1", sesion).ExecuteScalar());
        // Detaching leaves the .mdf in place, so the same file attaches again under the name taken
        // from the file.
        Assert.Equal("", conexion.AdjuntarBase(Ruta(nombre + ".mdf"), Servidor, Usuario, Pass));
        Assert.Contains(nombre, Bases());
    }

    [Fact]
    public void EliminarBase_DropsTheDatabaseAndItsFiles()
    {
        string nombre = Adjuntar();
        Assert.Equal("", conexion.EliminarBase(nombre, Servidor, Usuario, Pass));
        Assert.DoesNotContain(nombre, Bases());
        Assert.False(File.Exists(Path.Combine(carpeta, nombre + ".mdf")));
        // Once the database is gone, a second drop reports an error instead of succeeding.
        Assert.StartsWith("#Error borrando base", conexion.EliminarBase(nombre, Servidor, Usuario, Pass));
    }

    [Fact]
    public void RealizarCopia_ThenRestaurarCopia_UnderAnotherName_PutsItsFilesBesideTheBackup()
    {
        string nombre = Adjuntar();
        // With Pooling=false, disposing really closes the connection, rather than leaving a pooled
        // one open on the database.
        using (var sesion = new SqlConnection($"Data Source={Servidor};Initial Catalog={nombre};User ID={Usuario};Password={Pass};Pooling=false"))
        {
            sesion.Open();
            new SqlCommand("CREATE TABLE Tiendas (NumeroDeTienda INT, Nombre NVARCHAR(50))", sesion).ExecuteNonQuery();
            new SqlCommand("INSERT INTO Tiendas VALUES (1, 'Centro')", sesion).ExecuteNonQuery();
        }
        // The backup goes into a subfolder, so a restore placed beside it ends up in a different
        // folder from the original files.
        Directory.CreateDirectory(Path.Combine(carpeta, "copias"));
        string copia = Ruta(@"copias\" + nombre + ".bak");
        Assert.Equal("", conexion.RealizarCopia(copia, nombre, Servidor, Usuario, Pass));

        // Restoring under a new name puts its files beside the backup, which the PathBase check at
        // 145 confirms.
        Assert.Equal("", conexion.RestaurarCopia(copia, "Copia" + nombre, Servidor, Usuario, Pass));
        Assert.Contains("Copia" + nombre, Bases());
        Assert.Equal(Ruta("copias"), conexion.PathBase(Servidor, "Copia" + nombre, Usuario, Pass));
        using (var sesion = new SqlConnection($"Data Source={Servidor};Initial Catalog=Copia{nombre};User ID={Usuario};Password={Pass};Pooling=false"))
        {
            sesion.Open();
            Assert.Equal("Centro", new SqlCommand("SELECT Nombre FROM Tiendas WHERE NumeroDeTienda=1", sesion).ExecuteScalar());
        }
        // The path holds the name: restored over the same database, at the files it had.
        Assert.Equal("", conexion.RestaurarCopia(copia, nombre, Servidor, Usuario, Pass));
        Assert.Equal(carpeta.Replace('/', '\\'), conexion.PathBase(Servidor, nombre, Usuario, Pass));
    }

    [Fact]
    public void Errors_AreReportedAsText()
    {
        // Each error text starts with a prefix naming the step that failed: connecting, getting
        // the path, backing up or restoring.
        Assert.StartsWith("#Error conectando con servidor", conexion.AdjuntarBase(Ruta("x.mdf"), Servidor, Usuario, "mala"));
        Assert.StartsWith("#Error conectando con servidor", conexion.BasesSQL(Servidor, Usuario, "mala"));
        Assert.StartsWith("#Error obteniendo path", conexion.PathBase(Servidor, "NoExiste", Usuario, Pass));
        Assert.StartsWith("#Error realizando copia", conexion.RealizarCopia(Ruta("x.bak"), "NoExiste", Servidor, Usuario, Pass));
        Assert.StartsWith("#Error restaurando copia", conexion.RestaurarCopia(Ruta("NoExiste.bak"), "NoExiste", Servidor, Usuario, Pass));
    }
}
