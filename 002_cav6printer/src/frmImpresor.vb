' Windows Forms handlers for a printing tool. One button prints an XPS file from the application
' folder to a print queue looked up by name, with the colour mode taken from the radio buttons.
' The text box accepts dropped files and lists their paths. The install and process buttons call
' cav6_printerhelp_sdk.
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Printing.PaperSource
Imports System.Drawing.Printing.PrinterResolution
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Xps.Packaging
Imports System.Printing
Imports System.Windows.Controls

Public Class frmImpresor
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim strXPSFile As String
        strXPSFile = Application.StartupPath + "\00009.xps"

        Dim pd As New System.Windows.Controls.PrintDialog()
        Dim doc As New XpsDocument(strXPSFile, FileAccess.Read)

        ' The three checks are independent. If none is checked, the ticket keeps its default
        ' colour setting.
        If rdbColor.Checked Then
            pd.PrintTicket.OutputColor = System.Printing.OutputColor.Color
        End If

        If rdbGray.Checked Then
            pd.PrintTicket.OutputColor = System.Printing.OutputColor.Grayscale
        End If

        If rdbMono.Checked Then
            pd.PrintTicket.OutputColor = System.Printing.OutputColor.Monochrome
        End If

        Dim server As System.Printing.PrintServer = New System.Printing.PrintServer()
        Dim queue As System.Printing.PrintQueue = New System.Printing.PrintQueue(server, "Samsung ML-1660 Series")
        pd.PrintQueue = queue
        ' Printing goes through the fixed document sequence's paginator. The document is closed
        ' only after this call returns.
        pd.PrintDocument(doc.GetFixedDocumentSequence().DocumentPaginator, "Document title")
        doc.Close()

    End Sub

    Private Sub btninstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btninstall.Click
        cav6_printerhelp_sdk.XPSInstallDriver()
    End Sub

    Private Sub txtInput_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtInput.DragDrop
        ' A file drop yields an array of paths, shown one per line.
        MsgBox(Join(e.Data.GetData(DataFormats.FileDrop), vbCrLf))
    End Sub

    Private Sub txtInput_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtInput.DragEnter
        ' Only file drops get the Copy effect; any other data leaves the effect unset.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub btnProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProcess.Click
        ' Output names are built from the input path without its extension, so in\scan.xps gives
        ' in\scan%1.bmp and in\scan_done.txt.
        cav6_printerhelp_sdk.doAction("extract", txtInput.Text, IO.Path.ChangeExtension(txtInput.Text, Nothing) & "%1.bmp", IO.Path.ChangeExtension(txtInput.Text, Nothing) & "_done.txt", "", "")
    End Sub
End Class
