Imports System.Runtime.InteropServices

''' <summary>
''' Declaraciones del API de Windows para enumerar los modos de la pantalla.
''' </summary>
Public Module Constantes

  <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
  Public Structure DEVMODE
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmDeviceName As String
    Public dmSpecVersion As Short
    Public dmDriverVersion As Short
    Public dmSize As Short
    Public dmDriverExtra As Short
    Public dmFields As Integer
    Public dmPositionX As Integer
    Public dmPositionY As Integer
    Public dmDisplayOrientation As Integer
    Public dmDisplayFixedOutput As Integer
    Public dmColor As Short
    Public dmDuplex As Short
    Public dmYResolution As Short
    Public dmTTOption As Short
    Public dmCollate As Short
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmFormName As String
    Public dmLogPixels As Short
    Public dmBitsPerPel As Integer
    Public dmPelsWidth As Integer
    Public dmPelsHeight As Integer
    Public dmDisplayFlags As Integer
    Public dmDisplayFrequency As Integer
  End Structure

  ''' <summary>iModeNum -1 es el modo actual; de 0 en adelante, los modos que admite la pantalla.</summary>
  Public Declare Auto Function EnumDisplaySettings Lib "user32.dll" (ByVal lpszDeviceName As Integer, ByVal iModeNum As Integer, ByRef lpDevMode As DEVMODE) As Boolean

  ''' <summary>
  ''' True cuando la resolución del modo, "AnchoxAlto", ya está en la lista.
  ''' </summary>
  Public Function CompareSettings(ByVal Mode As DEVMODE, ByVal arrRes As ArrayList) As Boolean
    Return arrRes.Contains(Mode.dmPelsWidth & "x" & Mode.dmPelsHeight)
  End Function

End Module
