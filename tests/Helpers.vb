<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Writes Language_<code>.xml beside the program for one test, and removes it after.
Friend Class LanguageFile
    Implements IDisposable
    Private ReadOnly strPath As String

    Sub New(ByVal strCode As String, ByVal ParamArray strElements() As String)
        strPath = Path.Combine(Application.StartupPath, "Language_" & strCode & ".xml")
        File.WriteAllLines(strPath, {"<Language>"}.Concat(strElements).Concat({"</Language>"}))
        strLanguage = strCode
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        File.Delete(strPath)
        strLanguage = "ENG"
    End Sub
End Class

' Closes each message box that the code shows on this thread, and counts them.
Friend Class MessageBoxCloser
    Implements IDisposable
    Private WithEvents tmrClose As New Timer With {.Interval = 100, .Enabled = True}
    Public intClosed As Integer

    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrClose.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToArray()
            frm.Close()
            intClosed += 1
        Next
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        tmrClose.Dispose()
    End Sub
End Class
