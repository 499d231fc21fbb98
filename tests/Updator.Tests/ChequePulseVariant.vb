' Starts Updator's ChequePulse variant for the tests: Form1 with ApplicationNameLBL set to
' "ChequePulse" before it loads, as the maker's switch in Form1.Designer.vb does.
Module ChequePulseVariant
    Sub Main()
        Dim form As New Updator.Form1()
        form.Controls.Find("ApplicationNameLBL", True)(0).Text = "ChequePulse"
        Application.Run(form)
    End Sub
End Module
