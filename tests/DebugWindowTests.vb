Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The debug window's path box, driven through the handlers that a drop raises.
''' </summary>
Public Class DebugWindowTests

    <Fact>
    Public Sub AFileDroppedOnThePathBoxIsLetInAndItsPathShown()
        Using window As New cav6printer.frmImpresor
            Dim box As Control = window.Controls("txtInput")
            Dim drop As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {"/tmp/caprn_25.xps"}), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
            GetType(Control).GetMethod("OnDragEnter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {drop})
            Assert.Equal(DragDropEffects.Copy, drop.Effect)

            ' Mono's message box is a form of its own: its text is read and it is closed.
            Dim shown As String = Nothing
            Dim closer As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler closer.Tick, Sub()
                                        Dim message As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                        If message IsNot window Then
                                            shown = message.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(message)
                                            message.Close()
                                        End If
                                    End Sub
            GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {drop})
            closer.Dispose()
            Assert.Equal("/tmp/caprn_25.xps", shown)
        End Using
    End Sub

End Class
