<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FicheirosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Sair = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Configurar = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Percurso = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Sql = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExecutaSQLQueryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListaMapas = New System.Windows.Forms.ListView()
        Me.ListaIcon = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusBarExt1 = New Syncfusion.Windows.Forms.Tools.Controls.StatusBar.StatusBarExt()
        Me.StatusBarPainel1 = New Syncfusion.Windows.Forms.Tools.StatusBarAdvPanel()
        Me.EscolhePasta = New System.Windows.Forms.FolderBrowserDialog()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.StatusBarExt1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusBarExt1.SuspendLayout()
        CType(Me.StatusBarPainel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FicheirosToolStripMenuItem, Me.Menu_Configurar})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(800, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "Menu"
        '
        'FicheirosToolStripMenuItem
        '
        Me.FicheirosToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Sair})
        Me.FicheirosToolStripMenuItem.Name = "FicheirosToolStripMenuItem"
        Me.FicheirosToolStripMenuItem.Size = New System.Drawing.Size(66, 20)
        Me.FicheirosToolStripMenuItem.Text = "Ficheiros"
        '
        'Menu_Sair
        '
        Me.Menu_Sair.Name = "Menu_Sair"
        Me.Menu_Sair.Size = New System.Drawing.Size(93, 22)
        Me.Menu_Sair.Text = "Sair"
        '
        'Menu_Configurar
        '
        Me.Menu_Configurar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Percurso, Me.Menu_Sql, Me.ToolStripMenuItem1, Me.ExecutaSQLQueryToolStripMenuItem})
        Me.Menu_Configurar.Name = "Menu_Configurar"
        Me.Menu_Configurar.Size = New System.Drawing.Size(76, 20)
        Me.Menu_Configurar.Text = "Configurar"
        '
        'Menu_Percurso
        '
        Me.Menu_Percurso.Name = "Menu_Percurso"
        Me.Menu_Percurso.Size = New System.Drawing.Size(180, 22)
        Me.Menu_Percurso.Text = "Percurso"
        '
        'Menu_Sql
        '
        Me.Menu_Sql.Name = "Menu_Sql"
        Me.Menu_Sql.Size = New System.Drawing.Size(180, 22)
        Me.Menu_Sql.Text = "Sql Server"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(177, 6)
        '
        'ExecutaSQLQueryToolStripMenuItem
        '
        Me.ExecutaSQLQueryToolStripMenuItem.Name = "ExecutaSQLQueryToolStripMenuItem"
        Me.ExecutaSQLQueryToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ExecutaSQLQueryToolStripMenuItem.Text = "Executa SQL Script"
        '
        'ListaMapas
        '
        Me.ListaMapas.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListaMapas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListaMapas.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListaMapas.HideSelection = False
        Me.ListaMapas.LargeImageList = Me.ListaIcon
        Me.ListaMapas.Location = New System.Drawing.Point(0, 24)
        Me.ListaMapas.MultiSelect = False
        Me.ListaMapas.Name = "ListaMapas"
        Me.ListaMapas.ShowGroups = False
        Me.ListaMapas.ShowItemToolTips = True
        Me.ListaMapas.Size = New System.Drawing.Size(800, 426)
        Me.ListaMapas.SmallImageList = Me.ListaIcon
        Me.ListaMapas.StateImageList = Me.ListaIcon
        Me.ListaMapas.TabIndex = 1
        Me.ListaMapas.UseCompatibleStateImageBehavior = False
        '
        'ListaIcon
        '
        Me.ListaIcon.ImageStream = CType(resources.GetObject("ListaIcon.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ListaIcon.TransparentColor = System.Drawing.Color.Transparent
        Me.ListaIcon.Images.SetKeyName(0, "isimapas.ico")
        '
        'StatusBarExt1
        '
        Me.StatusBarExt1.BeforeTouchSize = New System.Drawing.Size(800, 26)
        Me.StatusBarExt1.BorderColor = System.Drawing.SystemColors.Control
        Me.StatusBarExt1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StatusBarExt1.Controls.Add(Me.StatusBarPainel1)
        Me.StatusBarExt1.CustomLayoutBounds = New System.Drawing.Rectangle(0, 0, 0, 0)
        Me.StatusBarExt1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusBarExt1.Location = New System.Drawing.Point(0, 424)
        Me.StatusBarExt1.Name = "StatusBarExt1"
        Me.StatusBarExt1.Padding = New System.Windows.Forms.Padding(3)
        Me.StatusBarExt1.Size = New System.Drawing.Size(800, 26)
        Me.StatusBarExt1.Spacing = New System.Drawing.Size(2, 2)
        Me.StatusBarExt1.TabIndex = 3
        Me.StatusBarExt1.ThemesEnabled = True
        Me.StatusBarExt1.VisualStyle = Syncfusion.Windows.Forms.Tools.Controls.StatusBar.VisualStyle.Default
        '
        'StatusBarPainel1
        '
        Me.StatusBarPainel1.AutoSize = True
        Me.StatusBarPainel1.BackColor = System.Drawing.SystemColors.Control
        Me.StatusBarPainel1.BeforeTouchSize = New System.Drawing.Size(765, 20)
        Me.StatusBarPainel1.Border3DStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.StatusBarPainel1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.StatusBarPainel1.Location = New System.Drawing.Point(0, 2)
        Me.StatusBarPainel1.Margin = New System.Windows.Forms.Padding(0)
        Me.StatusBarPainel1.Name = "StatusBarPainel1"
        Me.StatusBarPainel1.Size = New System.Drawing.Size(765, 20)
        Me.StatusBarPainel1.TabIndex = 0
        Me.StatusBarPainel1.Text = Nothing
        Me.StatusBarPainel1.ThemesEnabled = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.StatusBarExt1)
        Me.Controls.Add(Me.ListaMapas)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "isiMapas"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.StatusBarExt1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusBarExt1.ResumeLayout(False)
        Me.StatusBarExt1.PerformLayout()
        CType(Me.StatusBarPainel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FicheirosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Sair As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Configurar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Percurso As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu_Sql As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListaMapas As System.Windows.Forms.ListView
    Friend WithEvents ListaIcon As System.Windows.Forms.ImageList
    Friend WithEvents StatusBarExt1 As Syncfusion.Windows.Forms.Tools.Controls.StatusBar.StatusBarExt
    Friend WithEvents StatusBarPainel1 As Syncfusion.Windows.Forms.Tools.StatusBarAdvPanel
    Friend WithEvents EscolhePasta As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExecutaSQLQueryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
