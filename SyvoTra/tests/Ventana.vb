Imports System.Reflection

''' <summary>
''' Starts the program as its users do, through Aplicacion.Main, on the display in DISPLAY; once
''' frmINI is open, runs a test on it, and closes the message boxes that it shows, keeping their texts.
''' </summary>
Public Module Ventana

  ''' <summary>Where frmINI saves its values: beside the program that runs it, here the test host.</summary>
  Public ReadOnly Ini As String = Application.StartupPath & "\GARSADEXTpvNet.ini"
  Public ReadOnly Mensajes As New List(Of String)

  Public Function Iniciar(ByVal prueba As Action(Of frmINI)) As frmINI
    Dim frm As frmINI = Nothing
    Dim fallo As Exception = Nothing
    Dim alAbrir As EventHandler = Nothing
    Dim cerrarMensajes As New Timer With {.Interval = 100}

    Mensajes.Clear()
    AddHandler cerrarMensajes.Tick,
      Sub()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
          If f.GetType().Name = "MessageBoxForm" Then
            Mensajes.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
            f.Close()
          End If
        Next
      End Sub
    alAbrir =
      Sub()
        RemoveHandler Application.Idle, alAbrir
        frm = CType(Application.OpenForms("frmINI"), frmINI)
        cerrarMensajes.Start()
        Try
          prueba(frm)
        Catch ex As Exception
          fallo = ex
        End Try
        cerrarMensajes.Stop()
        If frm.DialogResult = DialogResult.None Then frm.Close()
      End Sub
    AddHandler Application.Idle, alAbrir
    Aplicacion.Main()
    If fallo IsNot Nothing Then Throw New Exception(fallo.Message, fallo)
    Return frm
  End Function

  ''' <summary>Enters a field as a user does, raising its Enter event.</summary>
  Public Sub Entrar(ByVal campo As Control)
    campo.Focus()
    Application.DoEvents()
  End Sub

  ''' <summary>A key pressed in the window: the key-down message that its focused control receives.</summary>
  Public Sub Pulsar(ByVal frm As Form, ByVal tecla As Keys)
    Dim destino As Control = If(frm.ActiveControl, frm)
    GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(destino, {Message.Create(destino.Handle, &H100, New IntPtr(tecla), IntPtr.Zero)})
    Application.DoEvents()
  End Sub

End Module
