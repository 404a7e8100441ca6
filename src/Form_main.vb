Public Class Form_main

    Private Sub Form_main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OBJ_ProjVerz.Verzeichniss_ermitteln()
        OBJ_Init.InitLaden()
        OBJ_TxT.TxtLaden()
        ' Lines 0 to 2 of the language file are the window's captions.
        Me.Text = OBJ_TxT(0)
        ToolStripLabel1.Text = OBJ_TxT(1)
        ToolStripButton1.Text = OBJ_TxT(2)
        Registry.TEST_USB_PORT()
        D_Check.Adapter_pruefen(Registry.USB_Number)
    End Sub

    Private Sub Form_main_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SerialPort1_Schliessen()
        OBJ_Init.InitSchreiben()
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Info.ShowDialog()
    End Sub

    ''' <summary>
    ''' Mono never raises SerialPort.DataReceived, so the port is polled and each byte goes to
    ''' RxD_Save.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If SerialPort1.IsOpen Then
            Do While SerialPort1.BytesToRead > 0
                REC.Dat = CByte(SerialPort1.ReadByte())
                DatenSpeichern.Invoke()
            Loop
        End If
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Stop()
        RxST.Empfang_Auswerten()
    End Sub

End Class
