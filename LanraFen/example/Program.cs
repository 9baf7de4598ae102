// Short example of LanraFen: lists the SQL Servers on the network, then the databases of the
// server given on the command line.  Usage: mono Ejemplo.exe SERVER USER PASSWORD
using System;
using LanraFen;

class Program
{
    static void Main(string[] args)
    {
        IConexionSQL conexion = new ConexionSQL();
        Console.WriteLine("Servidores: " + conexion.ServidoresSQL());
        Console.WriteLine("Bases: " + conexion.BasesSQL(args[0], args[1], args[2]));
        Console.WriteLine("Numero de bases: " + conexion.BasesCount(args[0], args[1], args[2]));
    }
}
