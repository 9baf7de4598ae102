Imports DevExpress.XtraEditors
Imports VisualGest.Win.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmINI
    Inherits DevExpress.XtraEditors.XtraForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmINI))
        Me.pnbCabecera = New DevExpress.XtraEditors.SimpleButton
        Me.lbServidor = New System.Windows.Forms.Label
        Me.lbSesion = New System.Windows.Forms.Label
        Me.lbPassword = New System.Windows.Forms.Label
        Me.lbBase = New System.Windows.Forms.Label
        Me.lbTienda = New System.Windows.Forms.Label
        Me.lbCaja = New System.Windows.Forms.Label
        Me.lbResolucion = New System.Windows.Forms.Label
        Me.WiCVerticalRule1 = New VisualGest.Win.Controls.WiCVerticalRule
        Me.cbServidor = New DevExpress.XtraEditors.ComboBoxEdit
        Me.cbBases = New DevExpress.XtraEditors.ComboBoxEdit
        Me.cbTiendas = New DevExpress.XtraEditors.ComboBoxEdit
        Me.cbCajas = New DevExpress.XtraEditors.ComboBoxEdit
        Me.cbResolucion = New DevExpress.XtraEditors.ComboBoxEdit
        Me.txUsuario = New VisualGest.Win.Controls.WiCTextEdit
        Me.txPassword = New VisualGest.Win.Controls.WiCTextEdit
        Me.pnbAceptar = New VisualGest.Win.Controls.WiCPanelButton
        Me.pnbSalir = New VisualGest.Win.Controls.WiCPanelButton
        CType(Me.cbServidor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbBases.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbTiendas.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbCajas.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbResolucion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txUsuario.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnbCabecera
        '
        Me.pnbCabecera.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.pnbCabecera.AllowFocus = False
        Me.pnbCabecera.Appearance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnbCabecera.Appearance.Options.UseFont = True
        Me.pnbCabecera.Image = CType(resources.GetObject("pnbCabecera.Image"), System.Drawing.Image)
        Me.pnbCabecera.Location = New System.Drawing.Point(-4, -4)
        Me.pnbCabecera.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.pnbCabecera.Name = "pnbCabecera"
        Me.pnbCabecera.Size = New System.Drawing.Size(694, 63)
        Me.pnbCabecera.TabIndex = 0
        Me.pnbCabecera.TabStop = False
        Me.pnbCabecera.Text = "Seleccione el valor de los parámetros con los que desea iniciar el TPV la próxima" & _
            " vez que ejecute el programa."
        '
        'lbServidor
        '
        Me.lbServidor.AutoSize = True
        Me.lbServidor.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbServidor.Location = New System.Drawing.Point(12, 78)
        Me.lbServidor.Name = "lbServidor"
        Me.lbServidor.Size = New System.Drawing.Size(56, 16)
        Me.lbServidor.TabIndex = 1
        Me.lbServidor.Text = "Servidor"
        '
        'lbSesion
        '
        Me.lbSesion.AutoSize = True
        Me.lbSesion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbSesion.Location = New System.Drawing.Point(12, 118)
        Me.lbSesion.Name = "lbSesion"
        Me.lbSesion.Size = New System.Drawing.Size(51, 16)
        Me.lbSesion.TabIndex = 2
        Me.lbSesion.Text = "Usuario"
        '
        'lbPassword
        '
        Me.lbPassword.AutoSize = True
        Me.lbPassword.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbPassword.Location = New System.Drawing.Point(12, 158)
        Me.lbPassword.Name = "lbPassword"
        Me.lbPassword.Size = New System.Drawing.Size(63, 16)
        Me.lbPassword.TabIndex = 3
        Me.lbPassword.Text = "Password"
        '
        'lbBase
        '
        Me.lbBase.AutoSize = True
        Me.lbBase.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbBase.Location = New System.Drawing.Point(12, 198)
        Me.lbBase.Name = "lbBase"
        Me.lbBase.Size = New System.Drawing.Size(71, 16)
        Me.lbBase.TabIndex = 4
        Me.lbBase.Text = "Base Datos"
        '
        'lbTienda
        '
        Me.lbTienda.AutoSize = True
        Me.lbTienda.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTienda.Location = New System.Drawing.Point(305, 78)
        Me.lbTienda.Name = "lbTienda"
        Me.lbTienda.Size = New System.Drawing.Size(47, 16)
        Me.lbTienda.TabIndex = 5
        Me.lbTienda.Text = "Tienda"
        '
        'lbCaja
        '
        Me.lbCaja.AutoSize = True
        Me.lbCaja.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbCaja.Location = New System.Drawing.Point(305, 118)
        Me.lbCaja.Name = "lbCaja"
        Me.lbCaja.Size = New System.Drawing.Size(34, 16)
        Me.lbCaja.TabIndex = 6
        Me.lbCaja.Text = "Caja"
        '
        'lbResolucion
        '
        Me.lbResolucion.AutoSize = True
        Me.lbResolucion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbResolucion.Location = New System.Drawing.Point(305, 158)
        Me.lbResolucion.Name = "lbResolucion"
        Me.lbResolucion.Size = New System.Drawing.Size(124, 16)
        Me.lbResolucion.TabIndex = 7
        Me.lbResolucion.Text = "Probar resolución a:"
        '
        'WiCVerticalRule1
        '
        Me.WiCVerticalRule1.Location = New System.Drawing.Point(295, 70)
        Me.WiCVerticalRule1.Name = "WiCVerticalRule1"
        Me.WiCVerticalRule1.Size = New System.Drawing.Size(2, 130)
        Me.WiCVerticalRule1.TabIndex = 8
        '
        'cbServidor
        '
        Me.cbServidor.EditValue = ""
        Me.cbServidor.Location = New System.Drawing.Point(96, 72)
        Me.cbServidor.Name = "cbServidor"
        Me.cbServidor.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbServidor.Properties.Appearance.Options.UseFont = True
        Me.cbServidor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbServidor.Size = New System.Drawing.Size(194, 26)
        Me.cbServidor.TabIndex = 9
        '
        'cbBases
        '
        Me.cbBases.EditValue = ""
        Me.cbBases.Location = New System.Drawing.Point(96, 188)
        Me.cbBases.Name = "cbBases"
        Me.cbBases.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbBases.Properties.Appearance.Options.UseFont = True
        Me.cbBases.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbBases.Size = New System.Drawing.Size(194, 26)
        Me.cbBases.TabIndex = 10
        '
        'cbTiendas
        '
        Me.cbTiendas.EditValue = ""
        Me.cbTiendas.Location = New System.Drawing.Point(352, 72)
        Me.cbTiendas.Name = "cbTiendas"
        Me.cbTiendas.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbTiendas.Properties.Appearance.Options.UseFont = True
        Me.cbTiendas.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbTiendas.Size = New System.Drawing.Size(194, 26)
        Me.cbTiendas.TabIndex = 11
        '
        'cbCajas
        '
        Me.cbCajas.EditValue = ""
        Me.cbCajas.Location = New System.Drawing.Point(352, 112)
        Me.cbCajas.Name = "cbCajas"
        Me.cbCajas.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbCajas.Properties.Appearance.Options.UseFont = True
        Me.cbCajas.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbCajas.Size = New System.Drawing.Size(194, 26)
        Me.cbCajas.TabIndex = 12
        '
        'cbResolucion
        '
        Me.cbResolucion.EditValue = ""
        Me.cbResolucion.Location = New System.Drawing.Point(427, 152)
        Me.cbResolucion.Name = "cbResolucion"
        Me.cbResolucion.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbResolucion.Properties.Appearance.Options.UseFont = True
        Me.cbResolucion.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbResolucion.Size = New System.Drawing.Size(119, 26)
        Me.cbResolucion.TabIndex = 13
        '
        'txUsuario
        '
        Me.txUsuario.Control = Nothing
        Me.txUsuario.EditValue = ""
        Me.txUsuario.Location = New System.Drawing.Point(96, 112)
        Me.txUsuario.Name = "txUsuario"
        Me.txUsuario.Properties.AllowSpaces = False
        Me.txUsuario.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txUsuario.Properties.Appearance.Options.UseFont = True
        Me.txUsuario.Properties.CharactersAllowed = VisualGest.Win.Controls.CharactersAllowed.All
        Me.txUsuario.Properties.HighlightText = True
        Me.txUsuario.Properties.TouchScreenKeyboard = False
        Me.txUsuario.Size = New System.Drawing.Size(192, 26)
        Me.txUsuario.TabIndex = 14
        '
        'txPassword
        '
        Me.txPassword.Control = Nothing
        Me.txPassword.EditValue = ""
        Me.txPassword.Location = New System.Drawing.Point(96, 152)
        Me.txPassword.Name = "txPassword"
        Me.txPassword.Properties.AllowSpaces = False
        Me.txPassword.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txPassword.Properties.Appearance.Options.UseFont = True
        Me.txPassword.Properties.CharactersAllowed = VisualGest.Win.Controls.CharactersAllowed.All
        Me.txPassword.Properties.HighlightText = True
        Me.txPassword.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txPassword.Properties.TouchScreenKeyboard = False
        Me.txPassword.Size = New System.Drawing.Size(192, 26)
        Me.txPassword.TabIndex = 15
        '
        'pnbAceptar
        '
        Me.pnbAceptar.Appearance.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnbAceptar.Appearance.Options.UseFont = True
        Me.pnbAceptar.Appearance.Options.UseTextOptions = True
        Me.pnbAceptar.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.pnbAceptar.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.pnbAceptar.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.pnbAceptar.ImageAutoScale = False
        Me.pnbAceptar.ImageBorderColor = System.Drawing.Color.Blue
        Me.pnbAceptar.ImageButton = Nothing
        Me.pnbAceptar.ImageDrawBorder = False
        Me.pnbAceptar.ImagePadding = 10
        Me.pnbAceptar.Location = New System.Drawing.Point(564, 72)
        Me.pnbAceptar.MultiLineIfImageNull = True
        Me.pnbAceptar.Name = "pnbAceptar"
        Me.pnbAceptar.Size = New System.Drawing.Size(112, 65)
        Me.pnbAceptar.TabIndex = 16
        Me.pnbAceptar.TabStop = False
        Me.pnbAceptar.Text = "Aceptar"
        '
        'pnbSalir
        '
        Me.pnbSalir.Appearance.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnbSalir.Appearance.Options.UseFont = True
        Me.pnbSalir.Appearance.Options.UseTextOptions = True
        Me.pnbSalir.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.pnbSalir.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.pnbSalir.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.pnbSalir.ImageAutoScale = False
        Me.pnbSalir.ImageBorderColor = System.Drawing.Color.Blue
        Me.pnbSalir.ImageButton = Nothing
        Me.pnbSalir.ImageDrawBorder = False
        Me.pnbSalir.ImagePadding = 10
        Me.pnbSalir.Location = New System.Drawing.Point(564, 157)
        Me.pnbSalir.MultiLineIfImageNull = True
        Me.pnbSalir.Name = "pnbSalir"
        Me.pnbSalir.Size = New System.Drawing.Size(112, 65)
        Me.pnbSalir.TabIndex = 17
        Me.pnbSalir.TabStop = False
        Me.pnbSalir.Text = "Salir"
        '
        'frmINI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(690, 234)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnbSalir)
        Me.Controls.Add(Me.pnbAceptar)
        Me.Controls.Add(Me.txPassword)
        Me.Controls.Add(Me.txUsuario)
        Me.Controls.Add(Me.cbResolucion)
        Me.Controls.Add(Me.cbCajas)
        Me.Controls.Add(Me.cbTiendas)
        Me.Controls.Add(Me.cbBases)
        Me.Controls.Add(Me.cbServidor)
        Me.Controls.Add(Me.WiCVerticalRule1)
        Me.Controls.Add(Me.lbResolucion)
        Me.Controls.Add(Me.lbCaja)
        Me.Controls.Add(Me.lbTienda)
        Me.Controls.Add(Me.lbBase)
        Me.Controls.Add(Me.lbPassword)
        Me.Controls.Add(Me.lbSesion)
        Me.Controls.Add(Me.lbServidor)
        Me.Controls.Add(Me.pnbCabecera)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Name = "frmINI"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        CType(Me.cbServidor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbBases.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbTiendas.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbCajas.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbResolucion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txUsuario.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnbCabecera As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lbServidor As System.Windows.Forms.Label
    Friend WithEvents lbSesion As System.Windows.Forms.Label
    Friend WithEvents lbPassword As System.Windows.Forms.Label
    Friend WithEvents lbBase As System.Windows.Forms.Label
    Friend WithEvents lbTienda As System.Windows.Forms.Label
    Friend WithEvents lbCaja As System.Windows.Forms.Label
    Friend WithEvents lbResolucion As System.Windows.Forms.Label
    Friend WithEvents WiCVerticalRule1 As VisualGest.Win.Controls.WiCVerticalRule
    Friend WithEvents cbServidor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cbBases As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cbTiendas As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cbCajas As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cbResolucion As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents txUsuario As VisualGest.Win.Controls.WiCTextEdit
    Friend WithEvents txPassword As VisualGest.Win.Controls.WiCTextEdit
    Friend WithEvents pnbAceptar As VisualGest.Win.Controls.WiCPanelButton
    Friend WithEvents pnbSalir As VisualGest.Win.Controls.WiCPanelButton
End Class
