' Stand-in for the DevExpress editors that frmINI uses, built on plain WinForms: only the members
' that frmINI.vb and frmINI.Designer.vb call.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Global.DevExpress.Utils

  Public Enum Trimming
    EllipsisCharacter
  End Enum

  Public Enum VertAlignment
    Bottom
  End Enum

  Public Enum WordWrap
    Wrap
  End Enum

  Public Class AppearanceOptions
    Public Property UseFont As Boolean
    Public Property UseTextOptions As Boolean
  End Class

  Public Class TextOptions
    Public Property Trimming As Trimming
    Public Property VAlignment As VertAlignment
    Public Property WordWrap As WordWrap
  End Class

  ''' <summary>The look of an editor; its font is the font of the control that owns it.</summary>
  Public Class AppearanceObject
    Private ReadOnly owner As Control

    Public Sub New(ByVal owner As Control)
      Me.owner = owner
    End Sub

    Public ReadOnly Property Options As New AppearanceOptions
    Public ReadOnly Property TextOptions As New TextOptions

    ''' <summary>
    ''' Reads and writes the owning control's own font, unlike DevExpress, where the appearance
    ''' keeps a font of its own that is applied only when Options.UseFont is set.
    ''' </summary>
    Public Property Font As Font
      Get
        Return owner.Font
      End Get
      Set(ByVal value As Font)
        owner.Font = value
      End Set
    End Property
  End Class

End Namespace

Namespace Global.DevExpress.XtraEditors.Controls

  Public Enum ButtonPredefines
    Combo
  End Enum

  Public Class EditorButton
    Public Sub New(ByVal kind As ButtonPredefines)
      Me.Kind = kind
    End Sub

    Public ReadOnly Property Kind As ButtonPredefines
  End Class

End Namespace

Namespace Global.DevExpress.XtraEditors

  Public Class XtraForm
    Inherits Form
  End Class

  Public Class XtraMessageBox
    ''' <summary>
    ''' Shows the standard WinForms message box, unlike DevExpress, which shows its own skinned
    ''' message form.
    ''' </summary>
    Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
      Return MessageBox.Show(text, caption, buttons, icon)
    End Function
  End Class

  ''' <summary>A button that shows its image before its text.</summary>
  Public Class SimpleButton
    Inherits Button

    Public Sub New()
      Appearance = New Utils.AppearanceObject(Me)
      TextImageRelation = TextImageRelation.ImageBeforeText
    End Sub

    Public ReadOnly Property Appearance As Utils.AppearanceObject
    ''' <summary>
    ''' Only stored here, so the button still takes focus when it is False, unlike DevExpress, where
    ''' False keeps the focus off the button.
    ''' </summary>
    Public Property AllowFocus As Boolean = True
  End Class

  ''' <summary>The settings of an editor, which the designer initializes.</summary>
  Public Class RepositoryItem
    Implements ISupportInitialize

    Public Sub New(ByVal owner As Control)
      Appearance = New Utils.AppearanceObject(owner)
    End Sub

    Public ReadOnly Property Appearance As Utils.AppearanceObject

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
  End Class

  Public Class RepositoryItemComboBox
    Inherits RepositoryItem

    Private ReadOnly owner As ComboBox

    Public Sub New(ByVal owner As ComboBox)
      MyBase.New(owner)
      Me.owner = owner
    End Sub

    Public ReadOnly Property Buttons As New List(Of Controls.EditorButton)

    Public ReadOnly Property Items As ComboBox.ObjectCollection
      Get
        Return owner.Items
      End Get
    End Property
  End Class

  ''' <summary>A combo that lists its items and takes typed text.</summary>
  Public Class ComboBoxEdit
    Inherits ComboBox

    Public Sub New()
      Properties = New RepositoryItemComboBox(Me)
    End Sub

    Public ReadOnly Property Properties As RepositoryItemComboBox

    Public Property EditValue As Object
      Get
        Return Text
      End Get
      Set(ByVal value As Object)
        Text = CStr(value)
      End Set
    End Property
  End Class

End Namespace
