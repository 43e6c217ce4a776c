Imports System.Reflection

''' <summary>
''' Drives the forms as a user does under Mono's WinForms: a key press goes through the control's
''' own key handling, and every message box opened on the way is read and closed.
''' </summary>
Module UiDriver
    Function Find(ByVal parent As Control, ByVal name As String) As Control
        Return parent.Controls.Find(name, True)(0)
    End Function

    Sub Pump()
        For i As Integer = 1 To 3
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>Raises the event behind a protected On… method, as the control does on input.</summary>
    Sub Raise(ByVal c As Control, ByVal onMethod As String, ByVal e As EventArgs)
        c.GetType().GetMethod(onMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
        Pump()
    End Sub

    Sub Press(ByVal c As Control, ByVal k As Keys)
        Raise(c, "OnKeyDown", New KeyEventArgs(k))
    End Sub

    Sub FocusOn(ByVal c As Control)
        c.Focus()
        Pump()
    End Sub

    ''' <summary>Runs act and returns the text of each message box it opened, closing each one.</summary>
    Function Messages(ByVal act As Action) As List(Of String)
        Dim seen As New List(Of String)
        Dim watch As New Timer With {.Interval = 50}
        AddHandler watch.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If f.GetType().Name = "MessageBoxForm" Then
                        seen.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                        f.Close()
                    End If
                Next
            End Sub
        watch.Start()
        Try
            act()
            Pump()
        Finally
            watch.Stop()
            watch.Dispose()
        End Try
        Return seen
    End Function

    Function FieldOf(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().BaseType.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function
End Module
