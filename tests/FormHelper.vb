Imports System.Reflection
Imports System.Windows.Forms

' Drives the real forms: shows them, clicks, and closes the message boxes they open, keeping their texts.
Module FormHelper
    Function Field(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        ' Also searches nested containers; a name that is not found fails on the index.
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Function Messages(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread, so it fires only while the action pumps
        ' messages, as a modal message box does.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' The matches are copied with ToList first because closing a box changes
                ' Application.OpenForms.
                For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                    texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                    box.Close()
                Next
            End Sub
        timer.Start()
        action()
        ' Boxes opened after the action returns are neither closed nor collected.
        timer.Stop()
        Return texts
    End Function
End Module
