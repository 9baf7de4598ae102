' Stand-in for the VisualGest controls and helpers that SyvoTra uses, built on plain WinForms:
' only the members that its files call.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Namespace Global.VisualGest.Win.Controls

  Public Enum CharactersAllowed
    All
  End Enum

  ''' <summary>A vertical line between two groups of fields.</summary>
  Public Class WiCVerticalRule
    Inherits Label

    Public Sub New()
      BorderStyle = BorderStyle.Fixed3D
    End Sub
  End Class

  Public Class RepositoryItemWiCTextEdit
    Inherits DevExpress.XtraEditors.RepositoryItem

    Private ReadOnly owner As TextBox

    Public Sub New(ByVal owner As TextBox)
      MyBase.New(owner)
      Me.owner = owner
    End Sub

    Public Property AllowSpaces As Boolean
    Public Property CharactersAllowed As CharactersAllowed
    Public Property HighlightText As Boolean
    Public Property TouchScreenKeyboard As Boolean

    Public Property PasswordChar As Char
      Get
        Return owner.PasswordChar
      End Get
      Set(ByVal value As Char)
        owner.PasswordChar = value
      End Set
    End Property
  End Class

  ''' <summary>A text box; with a PasswordChar it masks what is typed.</summary>
  Public Class WiCTextEdit
    Inherits TextBox

    Public Sub New()
      Properties = New RepositoryItemWiCTextEdit(Me)
    End Sub

    Public ReadOnly Property Properties As RepositoryItemWiCTextEdit
    Public Property Control As System.Windows.Forms.Control

    Public Property EditValue As Object
      Get
        Return Text
      End Get
      Set(ByVal value As Object)
        Text = CStr(value)
      End Set
    End Property
  End Class

  ''' <summary>A button with its image above its text.</summary>
  Public Class WiCPanelButton
    Inherits DevExpress.XtraEditors.SimpleButton

    Public Sub New()
      TextImageRelation = TextImageRelation.ImageAboveText
    End Sub

    Public Property ImageAutoScale As Boolean
    Public Property ImageBorderColor As Color
    Public Property ImageDrawBorder As Boolean
    Public Property ImagePadding As Integer
    Public Property MultiLineIfImageNull As Boolean

    Public Property ImageButton As Image
      Get
        Return Image
      End Get
      Set(ByVal value As Image)
        Image = value
      End Set
    End Property
  End Class

End Namespace

Namespace Global.VisualGest.Helpers

  ''' <summary>Reads and writes an INI file: "[Section]" lines, each followed by its "Key=Value" lines.</summary>
  Public Class IniFileIO
    Private ReadOnly sArchivo As String

    Public Sub New(ByVal sArchivo As String)
      Me.sArchivo = sArchivo
    End Sub

    Public Function ReadString(ByVal sSeccion As String, ByVal sClave As String, ByVal sDefecto As String) As String
      Dim lineas As List(Of String) = Leer()
      Dim i As Integer = Buscar(lineas, sSeccion, sClave, 0)
      Return If(i < 0, sDefecto, lineas(i).Substring(lineas(i).IndexOf("="c) + 1).Trim())
    End Function

    Public Function ReadInteger(ByVal sSeccion As String, ByVal sClave As String, ByVal iDefecto As Integer) As Integer
      Dim iValor As Integer
      Return If(Integer.TryParse(ReadString(sSeccion, sClave, ""), iValor), iValor, iDefecto)
    End Function

    Public Sub WriteString(ByVal sSeccion As String, ByVal sClave As String, ByVal sValor As String)
      Dim lineas As List(Of String) = Leer()
      Dim iFin As Integer
      Dim i As Integer = Buscar(lineas, sSeccion, sClave, iFin)
      If i >= 0 Then
        lineas(i) = sClave & "=" & sValor
      ElseIf iFin >= 0 Then
        lineas.Insert(iFin, sClave & "=" & sValor)
      Else
        lineas.Add("[" & sSeccion & "]")
        lineas.Add(sClave & "=" & sValor)
      End If
      File.WriteAllLines(sArchivo, lineas)
    End Sub

    Public Sub WriteInteger(ByVal sSeccion As String, ByVal sClave As String, ByVal iValor As Integer)
      WriteString(sSeccion, sClave, iValor.ToString())
    End Sub

    Private Function Leer() As List(Of String)
      Return If(File.Exists(sArchivo), New List(Of String)(File.ReadAllLines(sArchivo)), New List(Of String))
    End Function

    ''' <summary>
    ''' The line of the key in the section, or -1; iFin is where the section ends, or -1 when the
    ''' file has no such section.
    ''' </summary>
    Private Shared Function Buscar(ByVal lineas As List(Of String), ByVal sSeccion As String, ByVal sClave As String, ByRef iFin As Integer) As Integer
      Dim bEnSeccion As Boolean = False
      iFin = -1
      For i As Integer = 0 To lineas.Count - 1
        Dim sLinea As String = lineas(i).Trim()
        If sLinea.StartsWith("[") Then
          If bEnSeccion Then Exit For
          bEnSeccion = String.Equals(sLinea, "[" & sSeccion & "]", StringComparison.OrdinalIgnoreCase)
          If bEnSeccion Then iFin = i + 1
        ElseIf bEnSeccion AndAlso sLinea.Contains("=") Then
          iFin = i + 1
          If String.Equals(sLinea.Substring(0, sLinea.IndexOf("="c)).Trim(), sClave, StringComparison.OrdinalIgnoreCase) Then Return i
        End If
      Next
      Return -1
    End Function
  End Class

End Namespace
