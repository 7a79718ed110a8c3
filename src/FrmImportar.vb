<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

    Dim sFicheiroisi As String
    Dim myQueroSair As Boolean = False
    Dim bValidar As Boolean = False
    'excel
    Dim dtExcel As DataTable
    Dim myExcel As New DataTable
    Private oDados As New Cl_Dados
    Dim bTudoOk As Boolean = True
    Dim sLicenciamento As String
    Dim sVersaoAPP As String
    Dim sArtDef As String
    Dim bPedeBD As Boolean
    Dim sRegIvaNc As String
    Dim sSinalArtigos As String
    Dim sBD_GALRONIX() As String

    ''' <summary>
    ''' InitializeComponent must run here, before the Load handler, because Load and Limpar read and
    ''' change these controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally block makes the base Dispose run even when disposing the component
            ' container throws.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmImportar))
        Me.Bt_sair = New System.Windows.Forms.Button()
        Me.Grid = New Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Tb_Fornec = New System.Windows.Forms.TextBox()
        Me.Lb_Fornec = New System.Windows.Forms.Label()
        Me.Rb_Barras = New System.Windows.Forms.RadioButton()
        Me.Rb_Artigos = New System.Windows.Forms.RadioButton()
        Me.Tb_Campo = New System.Windows.Forms.TextBox()
        Me.Lb_Campo = New System.Windows.Forms.Label()
        Me.Bt_BD = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lb_Pasta = New System.Windows.Forms.Label()
        Me.Bt_Folder = New System.Windows.Forms.Button()
        Me.Tb_Folder = New System.Windows.Forms.TextBox()
        Me.btCancGerar = New System.Windows.Forms.Button()
        Me.BtConf = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Bt_Excel = New System.Windows.Forms.Button()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Bt_sair
        '
        Me.Bt_sair.CausesValidation = False
        Me.Bt_sair.Location = New System.Drawing.Point(915, 534)
        Me.Bt_sair.Name = "Bt_sair"
        Me.Bt_sair.Size = New System.Drawing.Size(75, 23)
        Me.Bt_sair.TabIndex = 801
        Me.Bt_sair.Text = "&Sair"
        Me.Bt_sair.UseVisualStyleBackColor = True
        '
        'Grid
        '
        Me.Grid.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.Grid.BackColor = System.Drawing.SystemColors.Control
        Me.Grid.Location = New System.Drawing.Point(5, 122)
        Me.Grid.Name = "Grid"
        Me.Grid.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.Grid.Size = New System.Drawing.Size(985, 397)
        Me.Grid.TabIndex = 802
        Me.Grid.Text = "GridGroupingControl1"
        Me.Grid.UseRightToLeftCompatibleTextBox = True
        Me.Grid.VersionInfo = "16.4460.0.42"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Tb_Fornec)
        Me.GroupBox1.Controls.Add(Me.Lb_Fornec)
        Me.GroupBox1.Controls.Add(Me.Rb_Barras)
        Me.GroupBox1.Controls.Add(Me.Rb_Artigos)
        Me.GroupBox1.Controls.Add(Me.Tb_Campo)
        Me.GroupBox1.Controls.Add(Me.Lb_Campo)
        Me.GroupBox1.Controls.Add(Me.Bt_BD)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.lb_Pasta)
        Me.GroupBox1.Controls.Add(Me.Bt_Folder)
        Me.GroupBox1.Controls.Add(Me.Tb_Folder)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(985, 111)
        Me.GroupBox1.TabIndex = 803
        Me.GroupBox1.TabStop = False
        '
        'Tb_Fornec
        '
        Me.Tb_Fornec.Location = New System.Drawing.Point(547, 62)
        Me.Tb_Fornec.MaxLength = 0
        Me.Tb_Fornec.Name = "Tb_Fornec"
        Me.Tb_Fornec.Size = New System.Drawing.Size(101, 20)
        Me.Tb_Fornec.TabIndex = 845
        Me.Tb_Fornec.Visible = False
        '
        'Lb_Fornec
        '
        Me.Lb_Fornec.Location = New System.Drawing.Point(497, 65)
        Me.Lb_Fornec.Name = "Lb_Fornec"
        Me.Lb_Fornec.Size = New System.Drawing.Size(44, 20)
        Me.Lb_Fornec.TabIndex = 844
        Me.Lb_Fornec.Text = "Fornec."
        Me.Lb_Fornec.Visible = False
        '
        'Rb_Barras
        '
        Me.Rb_Barras.AutoSize = True
        Me.Rb_Barras.Location = New System.Drawing.Point(147, 66)
        Me.Rb_Barras.Name = "Rb_Barras"
        Me.Rb_Barras.Size = New System.Drawing.Size(80, 17)
        Me.Rb_Barras.TabIndex = 843
        Me.Rb_Barras.TabStop = True
        Me.Rb_Barras.Text = "Cód. Barras"
        Me.Rb_Barras.UseVisualStyleBackColor = True
        Me.Rb_Barras.Visible = False
        '
        'Rb_Artigos
        '
        Me.Rb_Artigos.AutoSize = True
        Me.Rb_Artigos.Location = New System.Drawing.Point(64, 66)
        Me.Rb_Artigos.Name = "Rb_Artigos"
        Me.Rb_Artigos.Size = New System.Drawing.Size(57, 17)
        Me.Rb_Artigos.TabIndex = 842
        Me.Rb_Artigos.TabStop = True
        Me.Rb_Artigos.Text = "Artigos"
        Me.Rb_Artigos.UseVisualStyleBackColor = True
        Me.Rb_Artigos.Visible = False
        '
        'Tb_Campo
        '
        Me.Tb_Campo.Location = New System.Drawing.Point(355, 65)
        Me.Tb_Campo.MaxLength = 0
        Me.Tb_Campo.Name = "Tb_Campo"
        Me.Tb_Campo.Size = New System.Drawing.Size(101, 20)
        Me.Tb_Campo.TabIndex = 841
        Me.Tb_Campo.Visible = False
        '
        'Lb_Campo
        '
        Me.Lb_Campo.Location = New System.Drawing.Point(291, 68)
        Me.Lb_Campo.Name = "Lb_Campo"
        Me.Lb_Campo.Size = New System.Drawing.Size(44, 20)
        Me.Lb_Campo.TabIndex = 840
        Me.Lb_Campo.Text = "Prefixo"
        Me.Lb_Campo.Visible = False
        '
        'Bt_BD
        '
        Me.Bt_BD.Location = New System.Drawing.Point(897, 24)
        Me.Bt_BD.Name = "Bt_BD"
        Me.Bt_BD.Size = New System.Drawing.Size(75, 23)
        Me.Bt_BD.TabIndex = 839
        Me.Bt_BD.Text = "&Alterar BD"
        Me.Bt_BD.UseVisualStyleBackColor = True
        Me.Bt_BD.Visible = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(657, 28)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 17)
        Me.Label3.TabIndex = 838
        Me.Label3.Text = "Pasta"
        '
        'lb_Pasta
        '
        Me.lb_Pasta.Location = New System.Drawing.Point(14, 25)
        Me.lb_Pasta.Name = "lb_Pasta"
        Me.lb_Pasta.Size = New System.Drawing.Size(44, 20)
        Me.lb_Pasta.TabIndex = 799
        Me.lb_Pasta.Text = "Excel"
        '
        'Bt_Folder
        '
        Me.Bt_Folder.CausesValidation = False
        Me.Bt_Folder.Location = New System.Drawing.Point(520, 24)
        Me.Bt_Folder.Name = "Bt_Folder"
        Me.Bt_Folder.Size = New System.Drawing.Size(21, 22)
        Me.Bt_Folder.TabIndex = 800
        Me.Bt_Folder.TabStop = False
        Me.Bt_Folder.Text = "..."
        Me.Bt_Folder.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Bt_Folder.UseVisualStyleBackColor = True
        '
        'Tb_Folder
        '
        Me.Tb_Folder.Enabled = False
        Me.Tb_Folder.Location = New System.Drawing.Point(64, 25)
        Me.Tb_Folder.MaxLength = 0
        Me.Tb_Folder.Name = "Tb_Folder"
        Me.Tb_Folder.Size = New System.Drawing.Size(455, 20)
        Me.Tb_Folder.TabIndex = 798
        '
        'btCancGerar
        '
        Me.btCancGerar.Location = New System.Drawing.Point(86, 534)
        Me.btCancGerar.Name = "btCancGerar"
        Me.btCancGerar.Size = New System.Drawing.Size(75, 23)
        Me.btCancGerar.TabIndex = 805
        Me.btCancGerar.Text = "Ca&ncelar"
        Me.btCancGerar.UseVisualStyleBackColor = True
        '
        'BtConf
        '
        Me.BtConf.Location = New System.Drawing.Point(5, 534)
        Me.BtConf.Name = "BtConf"
        Me.BtConf.Size = New System.Drawing.Size(75, 23)
        Me.BtConf.TabIndex = 804
        Me.BtConf.Text = "&Confirmar"
        Me.BtConf.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(345, 537)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(361, 19)
        Me.Label1.TabIndex = 839
        Me.Label1.Text = "Pasta"
        '
        'Bt_Excel
        '
        Me.Bt_Excel.Location = New System.Drawing.Point(167, 534)
        Me.Bt_Excel.Name = "Bt_Excel"
        Me.Bt_Excel.Size = New System.Drawing.Size(75, 23)
        Me.Bt_Excel.TabIndex = 840
        Me.Bt_Excel.Text = "&Excel"
        Me.Bt_Excel.UseVisualStyleBackColor = True
        Me.Bt_Excel.Visible = False
        '
        'FrmImportar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(995, 565)
        Me.Controls.Add(Me.Bt_Excel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btCancGerar)
        Me.Controls.Add(Me.BtConf)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.Bt_sair)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmImportar"
        Me.Text = "Importar"
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' WithEvents lets handlers attach to these controls with Handles clauses, as Load does for the
    ''' form.
    ''' </summary>
    Friend WithEvents Bt_sair As Button
    Friend WithEvents Grid As Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents lb_Pasta As Label
    Friend WithEvents Bt_Folder As Button
    Friend WithEvents Tb_Folder As TextBox
    Friend WithEvents btCancGerar As Button
    Friend WithEvents BtConf As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Bt_BD As Button
    Friend WithEvents Tb_Campo As TextBox
    Friend WithEvents Lb_Campo As Label
    Friend WithEvents Rb_Barras As RadioButton
    Friend WithEvents Rb_Artigos As RadioButton
    Friend WithEvents Tb_Fornec As TextBox
    Friend WithEvents Lb_Fornec As Label
    Friend WithEvents Bt_Excel As Button

    Private Sub FrmImportar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sFicheiro As String

        ' Any non-empty command-line argument replaces the default name stored in sFicheiroisi.
        sFicheiro = Command()
        If sFicheiro > "" Then
            sFicheiroisi = sFicheiro

        Else
            sFicheiroisi = "ImportarPrecos"
        End If
        ' Licenciamento and LigaBD run before anything reads sLicenciamento or sVersaoAPP, which
        ' are first used by Limpar, the label texts and the edition switch below.
        bPedeBD = False
        Licenciamento()
        LigaBD(bPedeBD)
        ' Limpar reads sVersaoAPP to choose which controls to show, so sVersaoAPP must be set
        ' before this call.
        Limpar()

        ' Centres the form on the working area with integer division; for example, an area 1040
        ' high and a form 600 high give Top = 520 - 300 = 220.
        Me.Top = My.Computer.Screen.WorkingArea.Height \ 2 - Me.Height \ 2
        Me.Left = My.Computer.Screen.WorkingArea.Width \ 2 - Me.Width \ 2
        ' With KeyPreview on, the form receives key events before the control that has focus.
        Me.KeyPreview = True
        bValidar = False

        Label1.Text = "Licenciado a: " & sLicenciamento


        ' The label shows the assembly version, then the edition letter in brackets.
        Label3.Text = "Versão: " & My.Application.Info.Version.ToString & " (" & sVersaoAPP & ")"
        ' Editions D, E and H read nothing extra here; they differ only in the controls Limpar
        ' shows.
        Select Case sVersaoAPP
            Case "B", "C", "F"

                ' Editions B, C and F share the same extra read.
                LerArtDef()

            Case "I"

                ' CarregarBD receives the array first, and the same array then goes to
                ' LerArtDef_GALRONIX.
                CarregarBD(sBD_GALRONIX)
                LerArtDef_GALRONIX(sBD_GALRONIX)
            Case "A"
                LerParametros_EspecificoGrilo()
            ' Any edition letter not listed above reads nothing extra here.
            Case Else

        End Select
        ' Runs for every edition, after any edition-specific reads.
        LerEmpresa()
        LerParamApl()
    End Sub

    ''' <summary>
    ''' Limpar only ever makes edition controls visible, never hides them, so calling it after
    ''' sVersaoAPP changes leaves earlier controls showing.
    ''' </summary>
    Public Sub Limpar()


        ' Each call hides the grid and empties the three text boxes, whatever the edition.
        Grid.Visible = False
        Tb_Folder.Text = ""
        Tb_Campo.Text = ""
        Tb_Fornec.Text = ""


        ' Confirmar is disabled on every call, for every edition.
        BtConf.Enabled = False
        ' Every test below compares the same single letter, so at most one block runs per call.
        If sVersaoAPP = "C" Then
            Bt_BD.Visible = True
        End If
        If sVersaoAPP = "D" Then
            Tb_Campo.Visible = True
            Lb_Campo.Visible = True
            Rb_Artigos.Visible = True
            Rb_Barras.Visible = True
            ' Both radio buttons sit in GroupBox1, so checking Artigos leaves Cód. Barras
            ' unchecked and one option always selected.
            Rb_Artigos.Checked = True
        End If
        If sVersaoAPP = "E" Then
            ' Moves the supplier fields to the left of the row, where the edition D controls sit
            ' but stay hidden.
            Lb_Fornec.Location = New Point(14, 66)
            Tb_Fornec.Location = New Point(64, 66)
            Lb_Fornec.Visible = True
            Tb_Fornec.Visible = True
        End If
        If sVersaoAPP = "H" Then
            Bt_Excel.Visible = True
            ' Edition H shows the Excel button but leaves it disabled.
            Bt_Excel.Enabled = False
        End If

    End Sub

End Class
