''' <summary>
''' Drives the calculator form through reflection. The helper builds a form, sets its two non-public
''' text box properties, invokes a named non-public click handler and returns the result label's
''' text. The theory and fact tests supply the handler names, inputs and expected strings.
''' </summary>
Public Class Frm1Tests
    Private Shared Function Racunaj(handler As String, prvi As String, drugi As String) As String
        Using f As New KalkulatorV1.Frm1()
            Dim kontrola = Function(ime As String) CType(GetType(KalkulatorV1.Frm1).GetProperty(ime, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Control)
            kontrola("TxtBox1").Text = prvi
            kontrola("TxtBox2").Text = drugi
            ' The handler must accept (Object, EventArgs), because the form is passed as sender
            ' with EventArgs.Empty.
            GetType(KalkulatorV1.Frm1).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, New Object() {f, EventArgs.Empty})
            Return kontrola("LblRez").Text
        End Using
    End Function

    <Theory>
    <InlineData("BtnZbroji_Click", "3", "4", "7")>
    <InlineData("BtnOduzmi_Click", "3", "4", "-1")>
    <InlineData("BtnPomnozi_Click", "3", "4", "12")>
    <InlineData("BtnPodijeli_Click", "12", "4", "3")>
    Public Sub ButtonShowsResultOfBothNumbers(handler As String, prvi As String, drugi As String, rezultat As String)
        Assert.Equal(rezultat, Racunaj(handler, prvi, drugi))
    End Sub

    <Fact>
    Public Sub ValReadsCommaAsDecimalPointAndZeroDivisorGivesNoException()
        ' Expects "3,5" plus "1,25" to give 4.75, so commas are read as decimal points; CStr
        ' formats the expectation in the current culture.
        Assert.Equal(CStr(4.75), Racunaj("BtnZbroji_Click", "3,5", "1,25"))
        Assert.Equal(CStr(Double.PositiveInfinity), Racunaj("BtnPodijeli_Click", "1", "0"))
        ' Expects the empty divisor to count as zero, so 0/0 gives NaN rather than an exception.
        Assert.Equal(CStr(Double.NaN), Racunaj("BtnPodijeli_Click", "0", ""))
    End Sub
End Class
