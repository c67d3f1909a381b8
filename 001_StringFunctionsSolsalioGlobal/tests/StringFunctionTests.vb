''' <summary>
''' Exercises StringFunction through xUnit facts and theories: Persian number words, digit grouping
''' and padding, text cleanup and the TextBox helpers. The date theories put the three date boxes
''' and a fourth box on a shown form, so the focus DateValid leaves behind can be read from the
''' form's active control.
''' </summary>
Public Class StringFunctionTests
    Private ReadOnly sf As New StringFunction()

    <Theory>
    <InlineData("1234567", "يك ميليون و دويست و سي و چهار هزار و پانصد و شصت و هفت")>
    <InlineData("1000000", "يك ميليون")>
    <InlineData("215", "دويست و پانزده")>
    <InlineData("110", "يكصد و ده")>
    <InlineData("", "صفر")>
    Public Sub GetStrNumberNamesEachGroupOfThree(ByVal digits As String, ByVal words As String)
        ' Trim strips the spaces around GetStrNumber's words; empty input gives the word for zero.
        Assert.Equal(words, sf.GetStrNumber(digits).Trim())
    End Sub

    <Fact>
    Public Sub AnalyseGivesDigitsTheirWordsAndText()
        ' Number keeps only the digits 2, 1, 5 in their order, while Text keeps the input
        ' unchanged.
        Dim n As StringFunction.Num = sf.Analyse("a 2b15")
        Assert.Equal("215", n.Number)
        Assert.Equal("دويست و پانزده", n.SNumber.Trim())
        Assert.Equal("a 2b15", n.Text)
    End Sub

    <Fact>
    Public Sub NumberFormats()
        Assert.Equal("1,234,567", sf.GetFormat3("1234567"))
        Assert.Equal("00042", sf.GetFormat("42", 5))
        Assert.Equal("123456", sf.GetFormat("123456", 3))
    End Sub

    <Fact>
    Public Sub TextCleanup()
        Assert.Equal("Hello", sf.UpperFirst("hello"))
        ' NumSelect and ChrSelect split "a1b40-5" into its digits "1405" and the rest "ab-", each
        ' in original order.
        Assert.Equal("1405", sf.NumSelect("a1b40-5"))
        Assert.Equal("ab-", sf.ChrSelect("a1b40-5"))
        Assert.Equal("a b c", sf.NormalSt("a   b  c"))
    End Sub

    ' Returns DateValid's answer and the name of the box that has focus, on a shown form.
    Private Function CheckDate(ByVal yy As String, ByVal mm As String, ByVal dd As String) As String
        ' Focus is only tracked on a shown form with pumped messages, so the form is shown, the
        ' fourth box is focused and DoEvents runs around DateValid; if DateValid moves no focus,
        ' ActiveControl stays "Other".
        Using form As New Form()
            Dim sal As New TextBox() With {.Name = "Sal", .Text = yy}
            Dim mah As New TextBox() With {.Name = "Mah", .Text = mm, .Top = 30}
            Dim rooz As New TextBox() With {.Name = "Rooz", .Text = dd, .Top = 60}
            Dim other As New TextBox() With {.Name = "Other", .Top = 90}
            form.Controls.AddRange(New Control() {sal, mah, rooz, other})
            form.Show()
            other.Focus()
            Application.DoEvents()
            Dim valid As Boolean = sf.DateValid(sal, mah, rooz)
            Application.DoEvents()
            Return valid & " " & form.ActiveControl.Name
        End Using
    End Function

    ''' <summary>
    ''' Month 13 fails at Mah and year 49 at Sal; month 6 allows day 31 but month 7 does not; month
    ''' 12 day 30 passes for years 99 and 83, but year 84 allows only 29.
    ''' </summary>
    <Theory>
    <InlineData("99", "12", "30", "True Other")>
    <InlineData("99", "13", "1", "False Mah")>
    <InlineData("49", "1", "1", "False Sal")>
    <InlineData("80", "6", "31", "True Other")>
    <InlineData("80", "6", "32", "False Rooz")>
    <InlineData("80", "7", "31", "False Rooz")>
    <InlineData("83", "12", "30", "True Other")>
    <InlineData("84", "12", "30", "False Rooz")>
    <InlineData("84", "12", "29", "True Other")>
    Public Sub DateValidChecksMonthYearAndDayAndFocusesTheBadBox(ByVal yy As String, ByVal mm As String, ByVal dd As String, ByVal answer As String)
        Assert.Equal(answer, CheckDate(yy, mm, dd))
    End Sub

    <Fact>
    Public Sub HLightSelectsAllText()
        Dim box As New TextBox() With {.Text = "salam"}
        sf.HLight(box)
        Assert.Equal("salam", box.SelectedText)
    End Sub

    ''' <summary>
    ''' Empty text becomes "0", and existing commas are regrouped, so "12,34567" becomes
    ''' "1,234,567", with the caret after the last character.
    ''' </summary>
    <Theory>
    <InlineData("", "0")>
    <InlineData("1234567", "1,234,567")>
    <InlineData("12,34567", "1,234,567")>
    Public Sub F3TextBoxAddsSeparatorsAndPutsCaretAtEnd(ByVal text As String, ByVal formatted As String)
        Dim box As New TextBox() With {.Text = text}
        sf.F3TextBox(box)
        Assert.Equal(formatted, box.Text)
        Assert.Equal(formatted.Length, box.SelectionStart)
    End Sub
End Class
