/*
 * Declares the operations ConexionSQL implements, marked as an IUnknown-only COM interface so COM
 * clients bind to its methods through the vtable rather than IDispatch late binding.
 */
using System.Runtime.InteropServices;
namespace LanraFen
{
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IConexionSQL
    {
        string ServidoresSQL();
        string BasesSQL(string sServidor, string sUsuario, string sPass = "");
        string AdjuntarBase(string sRutaBaseOrigen, string sServidor, string sUsuario, string sPass = "", string sNombreBase = "");
        string SepararBase(string sNombreBase, string sServidor, string sUsuario, string sPass = "");
        string EliminarBase(string sNombreBase, string sServidor, string sUsuario, string sPass = "");
        string RestaurarCopia(string sRutaBaseOrigen, string sNombreBase, string sServidor, string sUsuario, string sPass = "");
        string RealizarCopia(string sRutaDestino, string sNombreBase, string sServidor, string sUsuario, string sPass = "");
        /// <summary>
        /// The only member returning int; it reports failures as 0 instead of an "#Error" string.
        /// </summary>
        int BasesCount(string sServidor, string sUsuario, string sPass = "");
        string PathBase(string sServidor, string sBase, string sUsuario, string sPass = "");
    }
}
