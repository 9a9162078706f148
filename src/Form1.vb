''' <summary>
''' Runs controle first, outside any Try, so its exceptions still escape Load; then verver, and if
''' versite names a newer version than this build a message box announces it, while any exception in
''' that check is swallowed.
''' </summary>
Public Class Form1
    Inherits Form

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        controle()
        Try
            verver()
            If versite <> "" AndAlso New Version(versite) > My.Application.Info.Version Then
                MsgBox("La version " & versite & " de ProBase est disponible")
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
