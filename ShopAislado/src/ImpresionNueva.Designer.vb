Partial Class ImpresionNueva
   Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

   'Observación: el Diseñador de Windows Forms requiere el siguiente procedimiento
   'Puede modificarse mediante el Diseñador de Windows Forms. 
   'No lo modifique mediante el editor de código.
   Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
   Friend WithEvents TopLeftColor As LaMarvin.Windows.Forms.ColorPicker
   Friend WithEvents BottomRightColor As LaMarvin.Windows.Forms.ColorPicker
   Friend WithEvents Label18 As System.Windows.Forms.Label
   Friend WithEvents TxtMoneda12 As TxtMoneda.TxtMoneda
   Friend WithEvents TxtMoneda2 As TxtMoneda.TxtMoneda
   Friend WithEvents TxtMoneda18 As TxtMoneda.TxtMoneda
   Friend WithEvents TxtMoneda4 As TxtMoneda.TxtMoneda
   Friend WithEvents TxtMoneda3 As TxtMoneda.TxtMoneda
   Friend WithEvents Label10 As System.Windows.Forms.Label
   Friend WithEvents Label8 As System.Windows.Forms.Label
   Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
   Friend WithEvents dgDetalle As System.Windows.Forms.DataGrid
   Friend WithEvents txtFocus As System.Windows.Forms.TextBox
   Friend WithEvents TxtMoneda15 As TxtMoneda.TxtMoneda
   Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
   Friend WithEvents WinPopup1 As WinPopup.WinPopup
   Friend WithEvents cmdImprimir As System.Windows.Forms.Button
   Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
   Friend WithEvents cmdLimpiar As System.Windows.Forms.Button
   Friend WithEvents Borrar1 As System.Windows.Forms.PictureBox
   Friend WithEvents Volcar1 As System.Windows.Forms.PictureBox
   Friend WithEvents Borrar2 As System.Windows.Forms.PictureBox
   Friend WithEvents Volcar2 As System.Windows.Forms.PictureBox
   Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
   Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
   Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
   Friend WithEvents btnImprimirSimple As System.Windows.Forms.Button
   Friend WithEvents Button1 As System.Windows.Forms.Button
   Friend WithEvents Button2 As System.Windows.Forms.Button
   Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
   Friend WithEvents TxtMoneda1 As TxtMoneda.TxtMoneda
   Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
   Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton
   Friend WithEvents RadioButton6 As System.Windows.Forms.RadioButton
   Friend WithEvents RadioButton7 As System.Windows.Forms.RadioButton
   'Requerido por el Diseñador de Windows Forms
   Private components As System.ComponentModel.IContainer

   ' Dispose overrides the base class and disposes of the components
   Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
      If Disposing Then
         If Not components Is Nothing Then
            components.Dispose()
         End If
      End If
      MyBase.Dispose(Disposing)
   End Sub

   'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
   'Se puede modificar usando el Diseñador de Windows Forms.  
   'No lo modifique con el editor de código.
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container
      Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ImpresionNueva))
      Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
      Me.cmdImprimir = New System.Windows.Forms.Button
      Me.cmdLimpiar = New System.Windows.Forms.Button
      Me.btnImprimirSimple = New System.Windows.Forms.Button
      Me.Button1 = New System.Windows.Forms.Button
      Me.Button2 = New System.Windows.Forms.Button
      Me.TopLeftColor = New LaMarvin.Windows.Forms.ColorPicker
      Me.BottomRightColor = New LaMarvin.Windows.Forms.ColorPicker
      Me.Label18 = New System.Windows.Forms.Label
      Me.TxtMoneda12 = New TxtMoneda.TxtMoneda(Me.components)
      Me.TxtMoneda2 = New TxtMoneda.TxtMoneda(Me.components)
      Me.TxtMoneda18 = New TxtMoneda.TxtMoneda(Me.components)
      Me.TxtMoneda4 = New TxtMoneda.TxtMoneda(Me.components)
      Me.TxtMoneda3 = New TxtMoneda.TxtMoneda(Me.components)
      Me.Label10 = New System.Windows.Forms.Label
      Me.Label8 = New System.Windows.Forms.Label
      Me.TextBox9 = New System.Windows.Forms.TextBox
      Me.dgDetalle = New System.Windows.Forms.DataGrid
      Me.txtFocus = New System.Windows.Forms.TextBox
      Me.TxtMoneda15 = New TxtMoneda.TxtMoneda(Me.components)
      Me.TextBox10 = New System.Windows.Forms.TextBox
      Me.WinPopup1 = New WinPopup.WinPopup
      Me.PrintDialog1 = New System.Windows.Forms.PrintDialog
      Me.Borrar1 = New System.Windows.Forms.PictureBox
      Me.Volcar1 = New System.Windows.Forms.PictureBox
      Me.Borrar2 = New System.Windows.Forms.PictureBox
      Me.Volcar2 = New System.Windows.Forms.PictureBox
      Me.RadioButton1 = New System.Windows.Forms.RadioButton
      Me.RadioButton2 = New System.Windows.Forms.RadioButton
      Me.RadioButton3 = New System.Windows.Forms.RadioButton
      Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
      Me.TxtMoneda1 = New TxtMoneda.TxtMoneda(Me.components)
      Me.RadioButton4 = New System.Windows.Forms.RadioButton
      Me.RadioButton5 = New System.Windows.Forms.RadioButton
      Me.RadioButton6 = New System.Windows.Forms.RadioButton
      Me.RadioButton7 = New System.Windows.Forms.RadioButton
      CType(Me.dgDetalle, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'cmdImprimir
      '
      Me.cmdImprimir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.cmdImprimir.BackColor = System.Drawing.Color.Transparent
      Me.cmdImprimir.FlatStyle = System.Windows.Forms.FlatStyle.Popup
      Me.cmdImprimir.Location = New System.Drawing.Point(392, 312)
      Me.cmdImprimir.Name = "cmdImprimir"
      Me.cmdImprimir.Size = New System.Drawing.Size(368, 35)
      Me.cmdImprimir.TabIndex = 2
      Me.cmdImprimir.Text = "Imprimir"
      Me.ToolTip1.SetToolTip(Me.cmdImprimir, "Buscar Comprobante")
      Me.cmdImprimir.Visible = False
      '
      'cmdLimpiar
      '
      Me.cmdLimpiar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.cmdLimpiar.BackColor = System.Drawing.Color.Transparent
      Me.cmdLimpiar.FlatStyle = System.Windows.Forms.FlatStyle.Popup
      Me.cmdLimpiar.Location = New System.Drawing.Point(16, 392)
      Me.cmdLimpiar.Name = "cmdLimpiar"
      Me.cmdLimpiar.Size = New System.Drawing.Size(368, 35)
      Me.cmdLimpiar.TabIndex = 3
      Me.cmdLimpiar.Text = "Limpiar"
      Me.ToolTip1.SetToolTip(Me.cmdLimpiar, "Buscar Comprobante")
      '
      'btnImprimirSimple
      '
      Me.btnImprimirSimple.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.btnImprimirSimple.BackColor = System.Drawing.Color.Transparent
      Me.btnImprimirSimple.FlatStyle = System.Windows.Forms.FlatStyle.Popup
      Me.btnImprimirSimple.Location = New System.Drawing.Point(16, 360)
      Me.btnImprimirSimple.Name = "btnImprimirSimple"
      Me.btnImprimirSimple.Size = New System.Drawing.Size(368, 35)
      Me.btnImprimirSimple.TabIndex = 507
      Me.btnImprimirSimple.Text = "Imprimir Directo"
      Me.ToolTip1.SetToolTip(Me.btnImprimirSimple, "Buscar Comprobante")
      Me.btnImprimirSimple.Visible = False
      '
      'Button1
      '
      Me.Button1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.Button1.BackColor = System.Drawing.Color.Transparent
      Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
      Me.Button1.Location = New System.Drawing.Point(408, 392)
      Me.Button1.Name = "Button1"
      Me.Button1.Size = New System.Drawing.Size(368, 35)
      Me.Button1.TabIndex = 508
      Me.Button1.Text = "Imprimir"
      Me.ToolTip1.SetToolTip(Me.Button1, "Buscar Comprobante")
      '
      'Button2
      '
      Me.Button2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.Button2.BackColor = System.Drawing.Color.Transparent
      Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
      Me.Button2.Location = New System.Drawing.Point(24, 312)
      Me.Button2.Name = "Button2"
      Me.Button2.Size = New System.Drawing.Size(368, 35)
      Me.Button2.TabIndex = 509
      Me.Button2.Text = "EXIT"
      Me.ToolTip1.SetToolTip(Me.Button2, "Buscar Comprobante")
      Me.Button2.Visible = False
      '
      'TopLeftColor
      '
      Me.TopLeftColor.Color = System.Drawing.SystemColors.Control
      Me.TopLeftColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
      Me.TopLeftColor.ForeColor = System.Drawing.Color.Cyan
      Me.TopLeftColor.Location = New System.Drawing.Point(0, 0)
      Me.TopLeftColor.Name = "TopLeftColor"
      Me.TopLeftColor.Size = New System.Drawing.Size(12, 12)
      Me.TopLeftColor.TabIndex = 5
      Me.TopLeftColor.Text = "ColorPicker1"
      Me.TopLeftColor.TextDisplayed = False
      '
      'BottomRightColor
      '
      Me.BottomRightColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.BottomRightColor.Color = System.Drawing.SystemColors.Control
      Me.BottomRightColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
      Me.BottomRightColor.Location = New System.Drawing.Point(783, 421)
      Me.BottomRightColor.Name = "BottomRightColor"
      Me.BottomRightColor.Size = New System.Drawing.Size(12, 12)
      Me.BottomRightColor.TabIndex = 4
      Me.BottomRightColor.Text = "ColorPicker1"
      Me.BottomRightColor.TextDisplayed = False
      '
      'Label18
      '
      Me.Label18.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.Label18.BackColor = System.Drawing.Color.Transparent
      Me.Label18.Location = New System.Drawing.Point(434, 358)
      Me.Label18.Name = "Label18"
      Me.Label18.Size = New System.Drawing.Size(168, 23)
      Me.Label18.TabIndex = 463
      Me.Label18.Text = "Total"
      Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'TxtMoneda12
      '
      Me.TxtMoneda12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.TxtMoneda12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.TxtMoneda12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.TxtMoneda12.Location = New System.Drawing.Point(615, 358)
      Me.TxtMoneda12.Name = "TxtMoneda12"
      Me.TxtMoneda12.ReadOnly = True
      Me.TxtMoneda12.Size = New System.Drawing.Size(147, 20)
      Me.TxtMoneda12.TabIndex = 459
      Me.TxtMoneda12.Text = ""
      Me.TxtMoneda12.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      Me.TxtMoneda12.TxtMonedaBase = "0"
      Me.TxtMoneda12.TxtMonedaDecimales = Nothing
      '
      'TxtMoneda2
      '
      Me.TxtMoneda2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.TxtMoneda2.Location = New System.Drawing.Point(16, 112)
      Me.TxtMoneda2.Name = "TxtMoneda2"
      Me.TxtMoneda2.Size = New System.Drawing.Size(192, 20)
      Me.TxtMoneda2.TabIndex = 478
      Me.TxtMoneda2.Text = "TxtMoneda2"
      Me.TxtMoneda2.TxtMonedaBase = "0"
      Me.TxtMoneda2.TxtMonedaDecimales = Nothing
      '
      'TxtMoneda18
      '
      Me.TxtMoneda18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.TxtMoneda18.Location = New System.Drawing.Point(16, 160)
      Me.TxtMoneda18.Name = "TxtMoneda18"
      Me.TxtMoneda18.Size = New System.Drawing.Size(192, 20)
      Me.TxtMoneda18.TabIndex = 466
      Me.TxtMoneda18.Text = "TxtMoneda18"
      Me.TxtMoneda18.TxtMonedaBase = "0"
      Me.TxtMoneda18.TxtMonedaDecimales = Nothing
      '
      'TxtMoneda4
      '
      Me.TxtMoneda4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.TxtMoneda4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.TxtMoneda4.Location = New System.Drawing.Point(16, 184)
      Me.TxtMoneda4.Name = "TxtMoneda4"
      Me.TxtMoneda4.Size = New System.Drawing.Size(192, 20)
      Me.TxtMoneda4.TabIndex = 12
      Me.TxtMoneda4.Text = "TxtMoneda4"
      Me.TxtMoneda4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      Me.TxtMoneda4.TxtMonedaBase = "0"
      Me.TxtMoneda4.TxtMonedaDecimales = Nothing
      '
      'TxtMoneda3
      '
      Me.TxtMoneda3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.TxtMoneda3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.TxtMoneda3.Location = New System.Drawing.Point(345, 40)
      Me.TxtMoneda3.Name = "TxtMoneda3"
      Me.TxtMoneda3.Size = New System.Drawing.Size(415, 20)
      Me.TxtMoneda3.TabIndex = 1
      Me.TxtMoneda3.Text = "TxtMoneda3"
      Me.TxtMoneda3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      Me.TxtMoneda3.TxtMonedaBase = "0"
      Me.TxtMoneda3.TxtMonedaDecimales = Nothing
      '
      'Label10
      '
      Me.Label10.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.Label10.BackColor = System.Drawing.Color.Transparent
      Me.Label10.Location = New System.Drawing.Point(640, 16)
      Me.Label10.Name = "Label10"
      Me.Label10.Size = New System.Drawing.Size(120, 23)
      Me.Label10.TabIndex = 440
      Me.Label10.Text = "cantidad"
      Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'Label8
      '
      Me.Label8.BackColor = System.Drawing.Color.Transparent
      Me.Label8.Location = New System.Drawing.Point(24, 16)
      Me.Label8.Name = "Label8"
      Me.Label8.Size = New System.Drawing.Size(56, 23)
      Me.Label8.TabIndex = 438
      Me.Label8.Text = "codigo"
      Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'TextBox9
      '
      Me.TextBox9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.TextBox9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.TextBox9.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.TextBox9.Location = New System.Drawing.Point(16, 40)
      Me.TextBox9.MaxLength = 25
      Me.TextBox9.Name = "TextBox9"
      Me.TextBox9.Size = New System.Drawing.Size(330, 20)
      Me.TextBox9.TabIndex = 0
      Me.TextBox9.Text = "TEXTBOX9"
      '
      'dgDetalle
      '
      Me.dgDetalle.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                  Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.dgDetalle.BorderStyle = System.Windows.Forms.BorderStyle.None
      Me.dgDetalle.CaptionText = "Detalle"
      Me.dgDetalle.DataMember = ""
      Me.dgDetalle.FlatMode = True
      Me.dgDetalle.HeaderForeColor = System.Drawing.SystemColors.ControlText
      Me.dgDetalle.Location = New System.Drawing.Point(16, 88)
      Me.dgDetalle.Name = "dgDetalle"
      Me.dgDetalle.Size = New System.Drawing.Size(746, 176)
      Me.dgDetalle.TabIndex = 15
      '
      'txtFocus
      '
      Me.txtFocus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.txtFocus.Location = New System.Drawing.Point(16, 88)
      Me.txtFocus.Name = "txtFocus"
      Me.txtFocus.Size = New System.Drawing.Size(192, 20)
      Me.txtFocus.TabIndex = 407
      Me.txtFocus.Text = "txtFocus"
      '
      'TxtMoneda15
      '
      Me.TxtMoneda15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.TxtMoneda15.Location = New System.Drawing.Point(16, 136)
      Me.TxtMoneda15.Name = "TxtMoneda15"
      Me.TxtMoneda15.Size = New System.Drawing.Size(192, 20)
      Me.TxtMoneda15.TabIndex = 456
      Me.TxtMoneda15.Text = "TxtMoneda15"
      Me.TxtMoneda15.TxtMonedaBase = "0"
      Me.TxtMoneda15.TxtMonedaDecimales = Nothing
      '
      'TextBox10
      '
      Me.TextBox10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.TextBox10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.TextBox10.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
      Me.TextBox10.Location = New System.Drawing.Point(16, 64)
      Me.TextBox10.Name = "TextBox10"
      Me.TextBox10.ReadOnly = True
      Me.TextBox10.Size = New System.Drawing.Size(746, 20)
      Me.TextBox10.TabIndex = 14
      Me.TextBox10.Text = "TEXTBOX10"
      '
      'WinPopup1
      '
      Me.WinPopup1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.WinPopup1.BackColor = System.Drawing.SystemColors.ActiveCaption
      Me.WinPopup1.ForeColor = System.Drawing.SystemColors.ControlText
      Me.WinPopup1.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.WinPopup1.Location = New System.Drawing.Point(554, 312)
      Me.WinPopup1.Name = "WinPopup1"
      Me.WinPopup1.Size = New System.Drawing.Size(230, 100)
      Me.WinPopup1.TabIndex = 499
      Me.WinPopup1.Visible = False
      Me.WinPopup1.WinPopupAutoHide = False
      Me.WinPopup1.WinPopupAutoShow = False
      Me.WinPopup1.WinPopupGosth = False
      Me.WinPopup1.WinPopupGosthSpeed = 25
      '
      'Borrar1
      '
      Me.Borrar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.Borrar1.BackColor = System.Drawing.Color.WhiteSmoke
      Me.Borrar1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.Borrar1.Image = CType(resources.GetObject("Borrar1.Image"), System.Drawing.Image)
      Me.Borrar1.Location = New System.Drawing.Point(760, 112)
      Me.Borrar1.Name = "Borrar1"
      Me.Borrar1.Size = New System.Drawing.Size(25, 25)
      Me.Borrar1.TabIndex = 501
      Me.Borrar1.TabStop = False
      Me.Borrar1.Visible = False
      '
      'Volcar1
      '
      Me.Volcar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.Volcar1.BackColor = System.Drawing.Color.WhiteSmoke
      Me.Volcar1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.Volcar1.Image = CType(resources.GetObject("Volcar1.Image"), System.Drawing.Image)
      Me.Volcar1.Location = New System.Drawing.Point(760, 88)
      Me.Volcar1.Name = "Volcar1"
      Me.Volcar1.Size = New System.Drawing.Size(25, 25)
      Me.Volcar1.TabIndex = 500
      Me.Volcar1.TabStop = False
      Me.Volcar1.Visible = False
      '
      'Borrar2
      '
      Me.Borrar2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.Borrar2.BackColor = System.Drawing.Color.WhiteSmoke
      Me.Borrar2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.Borrar2.Image = CType(resources.GetObject("Borrar2.Image"), System.Drawing.Image)
      Me.Borrar2.Location = New System.Drawing.Point(760, 112)
      Me.Borrar2.Name = "Borrar2"
      Me.Borrar2.Size = New System.Drawing.Size(25, 25)
      Me.Borrar2.TabIndex = 503
      Me.Borrar2.TabStop = False
      '
      'Volcar2
      '
      Me.Volcar2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.Volcar2.BackColor = System.Drawing.Color.WhiteSmoke
      Me.Volcar2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.Volcar2.Image = CType(resources.GetObject("Volcar2.Image"), System.Drawing.Image)
      Me.Volcar2.Location = New System.Drawing.Point(760, 88)
      Me.Volcar2.Name = "Volcar2"
      Me.Volcar2.Size = New System.Drawing.Size(25, 25)
      Me.Volcar2.TabIndex = 502
      Me.Volcar2.TabStop = False
      Me.Volcar2.Visible = False
      '
      'RadioButton1
      '
      Me.RadioButton1.BackColor = System.Drawing.Color.Transparent
      Me.RadioButton1.Location = New System.Drawing.Point(88, 8)
      Me.RadioButton1.Name = "RadioButton1"
      Me.RadioButton1.Size = New System.Drawing.Size(72, 24)
      Me.RadioButton1.TabIndex = 504
      Me.RadioButton1.Text = "Soviet"
      Me.RadioButton1.Visible = False
      '
      'RadioButton2
      '
      Me.RadioButton2.BackColor = System.Drawing.Color.Transparent
      Me.RadioButton2.Location = New System.Drawing.Point(168, 8)
      Me.RadioButton2.Name = "RadioButton2"
      Me.RadioButton2.Size = New System.Drawing.Size(72, 24)
      Me.RadioButton2.TabIndex = 505
      Me.RadioButton2.Text = "Mcgregor"
      Me.RadioButton2.Visible = False
      '
      'RadioButton3
      '
      Me.RadioButton3.BackColor = System.Drawing.Color.Transparent
      Me.RadioButton3.Location = New System.Drawing.Point(240, 8)
      Me.RadioButton3.Name = "RadioButton3"
      Me.RadioButton3.Size = New System.Drawing.Size(88, 24)
      Me.RadioButton3.TabIndex = 506
      Me.RadioButton3.Text = "Sh Britanico"
      Me.RadioButton3.Visible = False
      '
      'RichTextBox1
      '
      Me.RichTextBox1.Location = New System.Drawing.Point(488, 280)
      Me.RichTextBox1.Name = "RichTextBox1"
      Me.RichTextBox1.Size = New System.Drawing.Size(272, 56)
      Me.RichTextBox1.TabIndex = 510
      Me.RichTextBox1.Text = "Simple Demo that prints ""Zebra Tech Support"""
      Me.RichTextBox1.Visible = False
      '
      'TxtMoneda1
      '
      Me.TxtMoneda1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.TxtMoneda1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
      Me.TxtMoneda1.Location = New System.Drawing.Point(190, 206)
      Me.TxtMoneda1.Name = "TxtMoneda1"
      Me.TxtMoneda1.Size = New System.Drawing.Size(415, 20)
      Me.TxtMoneda1.TabIndex = 511
      Me.TxtMoneda1.Text = "TxtMoneda1"
      Me.TxtMoneda1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      Me.TxtMoneda1.TxtMonedaBase = "0"
      Me.TxtMoneda1.TxtMonedaDecimales = Nothing
      '
      'RadioButton4
      '
      Me.RadioButton4.BackColor = System.Drawing.Color.Transparent
      Me.RadioButton4.Location = New System.Drawing.Point(336, 8)
      Me.RadioButton4.Name = "RadioButton4"
      Me.RadioButton4.Size = New System.Drawing.Size(64, 24)
      Me.RadioButton4.TabIndex = 512
      Me.RadioButton4.Text = "Muestra"
      Me.RadioButton4.Visible = False
      '
      'RadioButton5
      '
      Me.RadioButton5.BackColor = System.Drawing.Color.Transparent
      Me.RadioButton5.Location = New System.Drawing.Point(408, 8)
      Me.RadioButton5.Name = "RadioButton5"
      Me.RadioButton5.Size = New System.Drawing.Size(80, 24)
      Me.RadioButton5.TabIndex = 513
      Me.RadioButton5.Text = "Barcelona"
      Me.RadioButton5.Visible = False
      '
      'RadioButton6
      '
      Me.RadioButton6.BackColor = System.Drawing.Color.Transparent
      Me.RadioButton6.Location = New System.Drawing.Point(496, 8)
      Me.RadioButton6.Name = "RadioButton6"
      Me.RadioButton6.Size = New System.Drawing.Size(88, 24)
      Me.RadioButton6.TabIndex = 514
      Me.RadioButton6.Text = "Manchester"
      Me.RadioButton6.Visible = False
      '
      'RadioButton7
      '
      Me.RadioButton7.BackColor = System.Drawing.Color.Transparent
      Me.RadioButton7.Location = New System.Drawing.Point(592, 8)
      Me.RadioButton7.Name = "RadioButton7"
      Me.RadioButton7.Size = New System.Drawing.Size(56, 24)
      Me.RadioButton7.TabIndex = 515
      Me.RadioButton7.Text = "Brasil"
      Me.RadioButton7.Visible = False
      '
      'ImpresionNueva
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(794, 432)
      Me.Controls.Add(Me.RadioButton7)
      Me.Controls.Add(Me.RadioButton6)
      Me.Controls.Add(Me.RadioButton5)
      Me.Controls.Add(Me.RadioButton4)
      Me.Controls.Add(Me.RichTextBox1)
      Me.Controls.Add(Me.Button2)
      Me.Controls.Add(Me.Button1)
      Me.Controls.Add(Me.btnImprimirSimple)
      Me.Controls.Add(Me.RadioButton3)
      Me.Controls.Add(Me.RadioButton2)
      Me.Controls.Add(Me.RadioButton1)
      Me.Controls.Add(Me.Borrar2)
      Me.Controls.Add(Me.Volcar2)
      Me.Controls.Add(Me.Borrar1)
      Me.Controls.Add(Me.Volcar1)
      Me.Controls.Add(Me.cmdLimpiar)
      Me.Controls.Add(Me.dgDetalle)
      Me.Controls.Add(Me.TextBox9)
      Me.Controls.Add(Me.TxtMoneda4)
      Me.Controls.Add(Me.TextBox10)
      Me.Controls.Add(Me.TxtMoneda3)
      Me.Controls.Add(Me.TxtMoneda12)
      Me.Controls.Add(Me.TxtMoneda18)
      Me.Controls.Add(Me.TxtMoneda15)
      Me.Controls.Add(Me.txtFocus)
      Me.Controls.Add(Me.TxtMoneda2)
      Me.Controls.Add(Me.TxtMoneda1)
      Me.Controls.Add(Me.WinPopup1)
      Me.Controls.Add(Me.TopLeftColor)
      Me.Controls.Add(Me.BottomRightColor)
      Me.Controls.Add(Me.Label10)
      Me.Controls.Add(Me.Label8)
      Me.Controls.Add(Me.Label18)
      Me.Controls.Add(Me.cmdImprimir)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
      Me.KeyPreview = True
      Me.Name = "ImpresionNueva"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "Zebra Tech Support"
      CType(Me.dgDetalle, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)

   End Sub

#End Region

End Class
