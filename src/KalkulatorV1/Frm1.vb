Namespace KalkulatorV1
Public Class Frm1
    Private Sub Frm1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CenterToScreen()
        ' Ovaj će kod izmjeniti lokaciju forme tako da će na prikaz doći na
        ' sredini ekrana
        MsgBox("Dobro dosli u kalkulator!", vbOKOnly, "Pozdrav!")
        ' Pozdravna poruka na početku programa
    End Sub

    Private Sub BtnZbroji_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnZbroji.Click
        ' Val reads only the leading number and takes a period as the decimal point, so a comma
        ' becomes a period first: "3,5" gives 3.5, and empty or text gives 0.
        LblRez.Text = Val(TxtBox1.Text.Replace(",", ".")) + Val(TxtBox2.Text.Replace(",", "."))
    End Sub

    Private Sub BtnOduzmi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOduzmi.Click
        LblRez.Text = Val(TxtBox1.Text.Replace(",", ".")) - Val(TxtBox2.Text.Replace(",", "."))
    End Sub

    Private Sub BtnPomnozi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPomnozi.Click
        LblRez.Text = Val(TxtBox1.Text.Replace(",", ".")) * Val(TxtBox2.Text.Replace(",", "."))
    End Sub

    Private Sub BtnPodijeli_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPodijeli.Click
        ' Val returns Double, so a zero divisor gives Infinity or NaN rather than an exception.
        LblRez.Text = Val(TxtBox1.Text.Replace(",", ".")) / Val(TxtBox2.Text.Replace(",", "."))
    End Sub

    Private Sub BtnIzlaz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnIzlaz.Click
        ' After this message, End stops the program at once, so form closing events do not run.
        MsgBox( _
            "Doviđenja!", vbOKOnly, "Hvala na korištenju!")
        End
    End Sub

    Private Sub BtnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAbout.Click
        MsgBox( _
        "Program napravio: Ivo Horvat", vbOKOnly, "Glavni majstor")
        MsgBox( _
           "Program napravljen dana: 22. 03. 2006.", vbOKOnly, "Vrijeme izrade")
    End Sub
End Class
End Namespace
