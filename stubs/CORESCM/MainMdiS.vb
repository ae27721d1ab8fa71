' Stand-in for the main SCM program's main form: it shows in its title what the launcher handed it.
Public Class MainMdiS
    Inherits Form

    Public Sub New(ByVal args As Hashtable)
        Me.Text = "CORESCM " + args("ID") + " " + args("WEBURL") + " " + args("DLLURL")
    End Sub
End Class
