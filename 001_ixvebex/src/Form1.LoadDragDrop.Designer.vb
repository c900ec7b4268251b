Partial Class Form1
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.fifsearch.Size = New System.Drawing.Size(135, 18)
        Me.fifsearch.TabIndex = 2
        Me.fifsearch.Text = "Caută..."
        'fifsc
        Me.fifsc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fifsc.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fifsc.ForeColor = System.Drawing.Color.DarkOrchid
        Me.fifsc.Location = New System.Drawing.Point(218, 4)
        Me.fifsc.Name = "fifsc"
        Me.fifsc.Size = New System.Drawing.Size(25, 12)
        Me.fifsc.TabIndex = 66
        Me.fifsc.Text = "9999"
        Me.fifsc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'fiibox
        Me.fiibox.BackColor = System.Drawing.Color.Orange
        Me.fiibox.Dock = System.Windows.Forms.DockStyle.Top
        Me.fiibox.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.fiibox.Location = New System.Drawing.Point(3, 3)
        Me.fiibox.Name = "fiibox"
        Me.fiibox.Size = New System.Drawing.Size(558, 28)
        Me.fiibox.TabIndex = 58
        Me.fiibox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.fiibox.Visible = False
        'tabae
        Me.tabae.BackColor = System.Drawing.Color.White
        Me.tabae.Controls.Add(Me.Button_ConfigurareRapida)
        Me.tabae.Controls.Add(Me.Button_Optim)
        Me.tabae.Controls.Add(Me.Button_Outbox)
        Me.tabae.Controls.Add(Me.Button_Inbox)
        Me.tabae.Controls.Add(Me.Button_VerificareD394)
        Me.tabae.Controls.Add(Me.Button_OPFVOnline)
        Me.tabae.Controls.Add(Me.Button_Dukintegrator)
        Me.tabae.Controls.Add(Me.Button_DespreBelriLix)
        Me.tabae.Controls.Add(Me.Button_ManualUtilizare)
        Me.tabae.Controls.Add(Me.Button_InregistrareFirma)
        Me.tabae.Controls.Add(Me.Button_SeteazaPinToken)
        Me.tabae.Controls.Add(Me.Button_SetariAplicatie)
        Me.tabae.Location = New System.Drawing.Point(80, 0)
        Me.tabae.Name = "tabae"
        Me.tabae.Padding = New System.Windows.Forms.Padding(3)
        Me.tabae.Size = New System.Drawing.Size(564, 289)
        Me.tabae.TabIndex = 3
        Me.tabae.Text = "Accesorii"
        'Button_ConfigurareRapida
        Me.Button_ConfigurareRapida.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_ConfigurareRapida.Image = My.Resources.Resources.flag_green
        Me.Button_ConfigurareRapida.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_ConfigurareRapida.Location = New System.Drawing.Point(349, 181)
        Me.Button_ConfigurareRapida.Name = "Button_ConfigurareRapida"
        Me.Button_ConfigurareRapida.Size = New System.Drawing.Size(167, 53)
        Me.Button_ConfigurareRapida.TabIndex = 12
        Me.Button_ConfigurareRapida.Text = "       Configurare rapidă"
        Me.Button_ConfigurareRapida.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_ConfigurareRapida.UseVisualStyleBackColor = True
        'Button_Optim
        Me.Button_Optim.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Optim.Image = My.Resources.Resources.pdf
        Me.Button_Optim.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_Optim.Location = New System.Drawing.Point(176, 181)
        Me.Button_Optim.Name = "Button_Optim"
        Me.Button_Optim.Size = New System.Drawing.Size(167, 53)
        Me.Button_Optim.TabIndex = 8
        Me.Button_Optim.Text = "       Optimizare Adobe"
        Me.Button_Optim.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_Optim.UseVisualStyleBackColor = True
        'Button_Outbox
        Me.Button_Outbox.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Outbox.Image = My.Resources.Resources.email
        Me.Button_Outbox.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_Outbox.Location = New System.Drawing.Point(176, 63)
        Me.Button_Outbox.Name = "Button_Outbox"
        Me.Button_Outbox.Size = New System.Drawing.Size(167, 53)
        Me.Button_Outbox.TabIndex = 6
        Me.Button_Outbox.Text = "       Outbox email"
        Me.Button_Outbox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_Outbox.UseVisualStyleBackColor = True
        'Button_Inbox
        Me.Button_Inbox.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Inbox.Image = My.Resources.Resources.email
        Me.Button_Inbox.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_Inbox.Location = New System.Drawing.Point(176, 4)
        Me.Button_Inbox.Name = "Button_Inbox"
        Me.Button_Inbox.Size = New System.Drawing.Size(167, 53)
        Me.Button_Inbox.TabIndex = 5
        Me.Button_Inbox.Text = "       Inbox email"
        Me.Button_Inbox.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_Inbox.UseVisualStyleBackColor = True
        'Button_VerificareD394
        Me.Button_VerificareD394.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_VerificareD394.Image = My.Resources.Resources.tick
        Me.Button_VerificareD394.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_VerificareD394.Location = New System.Drawing.Point(3, 122)
        Me.Button_VerificareD394.Name = "Button_VerificareD394"
        Me.Button_VerificareD394.Size = New System.Drawing.Size(167, 53)
        Me.Button_VerificareD394.TabIndex = 3
        Me.Button_VerificareD394.Text = "       Verificare D390/D394"
        Me.Button_VerificareD394.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_VerificareD394.UseVisualStyleBackColor = True
        'Button_OPFVOnline
        Me.Button_OPFVOnline.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_OPFVOnline.Image = My.Resources.Resources.bc
        Me.Button_OPFVOnline.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_OPFVOnline.Location = New System.Drawing.Point(349, 4)
        Me.Button_OPFVOnline.Name = "Button_OPFVOnline"
        Me.Button_OPFVOnline.Size = New System.Drawing.Size(167, 53)
        Me.Button_OPFVOnline.TabIndex = 9
        Me.Button_OPFVOnline.Text = "       OPFV Online"
        Me.Button_OPFVOnline.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_OPFVOnline.UseVisualStyleBackColor = True
        'Button_Dukintegrator
        Me.Button_Dukintegrator.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Dukintegrator.Image = My.Resources.Resources.java
        Me.Button_Dukintegrator.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_Dukintegrator.Location = New System.Drawing.Point(3, 181)
        Me.Button_Dukintegrator.Name = "Button_Dukintegrator"
        Me.Button_Dukintegrator.Size = New System.Drawing.Size(167, 53)
        Me.Button_Dukintegrator.TabIndex = 4
        Me.Button_Dukintegrator.Text = "       DUKIntegrator"
        Me.Button_Dukintegrator.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_Dukintegrator.UseVisualStyleBackColor = True
        'Button_DespreBelriLix
        Me.Button_DespreBelriLix.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_DespreBelriLix.Image = My.Resources.Resources.refresh
        Me.Button_DespreBelriLix.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_DespreBelriLix.Location = New System.Drawing.Point(349, 122)
        Me.Button_DespreBelriLix.Name = "Button_DespreBelriLix"
        Me.Button_DespreBelriLix.Size = New System.Drawing.Size(167, 53)
        Me.Button_DespreBelriLix.TabIndex = 11
        Me.Button_DespreBelriLix.Text = "       Actualizări"
        Me.Button_DespreBelriLix.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_DespreBelriLix.UseVisualStyleBackColor = True
        'Button_ManualUtilizare
        Me.Button_ManualUtilizare.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_ManualUtilizare.Image = My.Resources.Resources.help
        Me.Button_ManualUtilizare.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_ManualUtilizare.Location = New System.Drawing.Point(349, 63)
        Me.Button_ManualUtilizare.Name = "Button_ManualUtilizare"
        Me.Button_ManualUtilizare.Size = New System.Drawing.Size(167, 53)
        Me.Button_ManualUtilizare.TabIndex = 10
        Me.Button_ManualUtilizare.Text = "       Ghid de utilizare"
        Me.Button_ManualUtilizare.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_ManualUtilizare.UseVisualStyleBackColor = True
        'Button_InregistrareFirma
        Me.Button_InregistrareFirma.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_InregistrareFirma.Image = My.Resources.Resources.asterisk
        Me.Button_InregistrareFirma.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_InregistrareFirma.Location = New System.Drawing.Point(176, 122)
        Me.Button_InregistrareFirma.Name = "Button_InregistrareFirma"
        Me.Button_InregistrareFirma.Size = New System.Drawing.Size(167, 53)
        Me.Button_InregistrareFirma.TabIndex = 7
        Me.Button_InregistrareFirma.Text = "       Înregistrare firmă ANAF"
        Me.Button_InregistrareFirma.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_InregistrareFirma.UseVisualStyleBackColor = True
        'Button_SeteazaPinToken
        Me.Button_SeteazaPinToken.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_SeteazaPinToken.Image = My.Resources.Resources.key
        Me.Button_SeteazaPinToken.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_SeteazaPinToken.Location = New System.Drawing.Point(3, 63)
        Me.Button_SeteazaPinToken.Name = "Button_SeteazaPinToken"
        Me.Button_SeteazaPinToken.Size = New System.Drawing.Size(167, 53)
        Me.Button_SeteazaPinToken.TabIndex = 2
        Me.Button_SeteazaPinToken.Text = "       Autentificare"
        Me.Button_SeteazaPinToken.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_SeteazaPinToken.UseVisualStyleBackColor = True
        'Button_SetariAplicatie
        Me.Button_SetariAplicatie.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_SetariAplicatie.Image = My.Resources.Resources.wrench
        Me.Button_SetariAplicatie.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_SetariAplicatie.Location = New System.Drawing.Point(3, 4)
        Me.Button_SetariAplicatie.Name = "Button_SetariAplicatie"
        Me.Button_SetariAplicatie.Size = New System.Drawing.Size(167, 53)
        Me.Button_SetariAplicatie.TabIndex = 1
        Me.Button_SetariAplicatie.Text = "       Setări aplicație"
        Me.Button_SetariAplicatie.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_SetariAplicatie.UseVisualStyleBackColor = True
        'Form1
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(644, 341)
        Me.Controls.Add(Me.btn_update)
        Me.Controls.Add(Me.DotNetBarTabcontrol1)
        Me.Controls.Add(Me.iver)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(660, 380)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IxveBex - Transmitere declarații automat"
        Me.MenuDecl.ResumeLayout(False)
        Me.MenuTbl.ResumeLayout(False)
        Me.MenuSpv.ResumeLayout(False)
        Me.spvMenuTbl.ResumeLayout(False)
        Me.MenuInstrumente.ResumeLayout(False)
        Me.spvMenuInstrumente.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.fiMenuTbl.ResumeLayout(False)
        Me.MenuFirme.ResumeLayout(False)
        Me.fiMenuInstrumente.ResumeLayout(False)
        Me.MenuFact.ResumeLayout(False)
        Me.faMenuTbl.ResumeLayout(False)
        Me.faMenuInstrumente.ResumeLayout(False)
        Me.MenuTran.ResumeLayout(False)
        Me.TrMenuTbl.ResumeLayout(False)
        Me.trMenuInstrumente.ResumeLayout(False)
        Me.MenuAc.ResumeLayout(False)
        Me.AcMenuTbl.ResumeLayout(False)
        Me.AcMenuInstrumente.ResumeLayout(False)
        Me.DotNetBarTabcontrol1.ResumeLayout(False)
        Me.tabde.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.depp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.paneldesearch.ResumeLayout(False)
        CType(Me.defss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabfa.ResumeLayout(False)
        CType(Me.DataGridView4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.fvpp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelfasearch.ResumeLayout(False)
        CType(Me.fafss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabtr.ResumeLayout(False)
        CType(Me.DataGridView5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.tvpp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.paneltrsearch.ResumeLayout(False)
        CType(Me.trfss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabsp.ResumeLayout(False)
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.panelspsearch.ResumeLayout(False)
        CType(Me.spfss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabac.ResumeLayout(False)
        CType(Me.DataGridView6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.panelacsearch.ResumeLayout(False)
        CType(Me.acfss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabcf.ResumeLayout(False)
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.panelfisearch.ResumeLayout(False)
        CType(Me.fifss, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabae.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
