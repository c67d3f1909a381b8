' Turns digit strings into Persian number words, and offers small text, number-format and TextBox
' helpers for Windows Forms input. GetStrNumber splits a digit string into three-digit groups from
' the right, has Translate2 spell each group from the Rec word table, and joins the groups with
' scale words. Analyse pairs that spelling with the digits that NumSelect extracts. Translate2
' refills Rec on every call, so the table needs no separate setup. DateValid checks a two-digit
' Solar Hijri date held in three TextBoxes and moves focus to the first box that fails.
Imports System.Math
Imports System.Windows.Forms

Public Class StringFunction

    ''' <summary>
    ''' Result of Analyse: Number holds only the digits of Text, SNumber holds their spelling from
    ''' GetStrNumber, and Text holds the input unchanged.
    ''' </summary>
    Public Structure Num
        Dim Number As String
        Dim Text As String
        Dim SNumber As String
    End Structure

    Private Structure Identy
        Dim Number As Double
        Dim Name As String
    End Structure


    ''' <summary>
    ''' Word table for Translate2, indexed 0 to 200. The words for 1 to 20, the tens and 100 sit at
    ''' their own value, while 300 and 500 sit at 104 and 105, 1000 and 1,000,000 at 103 and 106,
    ''' and 200 at 200. Number repeats the value each word stands for.
    ''' </summary>
    Dim Rec(200) As Identy

    ''' <summary>
    ''' Writes only the listed slots, so every other index keeps an empty Name and Number 0.
    ''' </summary>
    Private Sub MakeRecordFull()
        Rec(1).Name = "يك"
        Rec(1).Number = 1

        Rec(2).Name = "دو"
        Rec(2).Number = 2

        Rec(3).Name = "سه"
        Rec(3).Number = 3

        Rec(4).Name = "چهار"
        Rec(4).Number = 4

        Rec(5).Name = "پنج"
        Rec(5).Number = 5

        Rec(6).Name = "شش"
        Rec(6).Number = 6

        Rec(7).Name = "هفت"
        Rec(7).Number = 7

        Rec(8).Name = "هشت"
        Rec(8).Number = 8

        Rec(9).Name = "نه"
        Rec(9).Number = 9

        Rec(10).Name = "ده"
        Rec(10).Number = 10

        Rec(11).Name = "يازده"
        Rec(11).Number = 11

        Rec(12).Name = "دوازده"
        Rec(12).Number = 12

        Rec(13).Name = "سيزده"
        Rec(13).Number = 13

        Rec(14).Name = "چهارده"
        Rec(14).Number = 14

        Rec(15).Name = "پانزده"
        Rec(15).Number = 15

        Rec(16).Name = "شانزده"
        Rec(16).Number = 16

        Rec(17).Name = "هفده"
        Rec(17).Number = 17

        Rec(18).Name = "هجده"
        Rec(18).Number = 18

        Rec(19).Name = "نوزده"
        Rec(19).Number = 19

        Rec(20).Name = "بيست"
        Rec(20).Number = 20

        Rec(30).Name = "سي"
        Rec(30).Number = 30

        Rec(40).Name = "چهل"
        Rec(40).Number = 40

        Rec(50).Name = "پنجاه"
        Rec(50).Number = 50

        Rec(60).Name = "شصت"
        Rec(60).Number = 60

        Rec(70).Name = "هفتاد"
        Rec(70).Number = 70

        Rec(80).Name = "هشتاد"
        Rec(80).Number = 80

        Rec(90).Name = "نود"
        Rec(90).Number = 90

        Rec(100).Name = "صد"
        Rec(100).Number = 100

        Rec(103).Name = "هزار"
        Rec(103).Number = 1000

        Rec(106).Name = "ميليون"
        Rec(106).Number = 1000000

        Rec(200).Name = "دويست"
        Rec(200).Number = 200

        Rec(104).Name = "سيصد"
        Rec(104).Number = 300

        Rec(105).Name = "پانصد"
        Rec(105).Number = 500

    End Sub


    Public Function GetStrNumber(ByVal Number As String) As String
        Dim s, s0, st As String

        ' Number of three-digit groups, rounded up: seven digits give 2 + 1 = 3.
        Dim GroupCount As Integer = Len(Number) \ 3

        If Len(Number) Mod 3 <> 0 Then
            GroupCount += 1
        End If
        Dim i As Integer

        For i = 1 To GroupCount
            ' Group i is the three characters ending (i - 1) * 3 from the right. For "1234567"
            ' that is "567", then "234", then "1".
            st = Translate2(Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Left(Number, Len(Number) - (i - 1) * 3), 3))
            ' Scale words are defined for groups 1 to 5. An empty group adds no scale word, so
            ' "1000" yields only the thousand phrase.
            Select Case i
                Case 1
                    s0 = IIf(st <> "", " و ", "")
                Case 2
                    s0 = IIf(st <> "", " هزار و ", "")
                Case 3
                    s0 = IIf(st <> "", " ميليون و ", "")
                Case 4
                    s0 = IIf(st <> "", " ميليارد و ", "")
                Case 5
                    s0 = IIf(st <> "", " ترليارد و ", "")
            End Select
            ' Prepending builds the text from the highest group down, with each group followed by
            ' its scale word and the connector.
            s = Trim(st) + s0 + Trim(s)
        Next
        If s <> "" Then
            ' Dropping two characters removes the trailing connector letter and space after the
            ' lowest non-empty group. With no digits at all, the zero word is returned.
            GetStrNumber = Left(s, Len(s) - 2)
        Else
            GetStrNumber = "صفر"
        End If
    End Function

    Private Function Translate2(ByVal Number As String) As String
        ' Rebuilds the table on every call.
        MakeRecordFull()

        Dim i, Ct, v As Integer
        Dim Ss, s0 As String

        ' v has at most three digits here, and Format(v, "000") pads it so that Ct 1, 2 and 3 read
        ' the hundreds, tens and units.
        v = Val(Number)

        ' Len of an Integer returns its storage size, 4, so Ct runs to 5. Positions 4 and 5 read
        ' an empty string, Val gives 0, and 0 matches no entry, so they add nothing.
        For Ct = 1 To Len(v) + 1
            i = Val(Mid(Format(v, "000"), Ct, 1))
            ' The connector goes only between parts, never before the first.
            s0 = IIf(Ss = "", "", " و ")
            ' Digits 2, 3 and 5 are looked up by position directly, with the hundreds word taken
            ' from its special slot. A 1 in the tens place starts a teen word.
            If Left(i, 1) = 5 Or Left(i, 1) = 2 Or Left(i, 1) = 3 Or (Left(i, 1) = 1 And Ct = 2) Then
                If Left(i, 1) = 5 Then
                    If Ct = 1 Then
                        Ss = Trim(Ss) + s0 + Rec(105).Name
                    End If
                    If Ct = 2 Then
                        Ss = Trim(Ss) + s0 + Rec(50).Name
                    End If
                    If Ct = 3 Then
                        Ss = Trim(Ss) + s0 + Rec(5).Name
                    End If

                End If
                If Left(i, 1) = 2 Then
                    If Ct = 1 Then
                        Ss = Trim(Ss) + s0 + Rec(200).Name
                    End If
                    If Ct = 2 Then
                        Ss = Trim(Ss) + s0 + Rec(20).Name
                    End If
                    If Ct = 3 Then
                        Ss = Trim(Ss) + s0 + Rec(2).Name
                    End If

                End If
                If Left(i, 1) = 3 Then
                    If Ct = 1 Then
                        Ss = Trim(Ss) + s0 + Rec(104).Name
                    End If
                    If Ct = 2 Then
                        Ss = Trim(Ss) + s0 + Rec(30).Name
                    End If
                    If Ct = 3 Then
                        Ss = Trim(Ss) + s0 + Rec(3).Name
                    End If

                End If
                If Left(i, 1) = 1 And Ct = 2 Then
                    ' Teens take the last two digits whole. For 215, Right gives 15, df = 5 finds
                    ' Rec(15), and Ct += 1 skips the units digit so 5 is not added again.
                    i = Microsoft.VisualBasic.Right(v, 2)
                    Dim df As Integer
                    For df = 0 To 10
                        If i = Rec(df + 10).Number Then
                            Ss = Trim(Ss) + s0 + Trim(Rec(df + 10).Name)
                            Ct += 1
                            Exit For
                        End If
                    Next
                End If

            Else

                Dim kl As Integer
                ' Covers the remaining digits 1, 4, 6, 7, 8 and 9. Hundreds append the hundred
                ' word to the unit word, tens read Rec(kl * 10), and units read Rec(kl); 0 matches
                ' nothing and adds no word. For 340 the result is the 300 word, the connector,
                ' then the 40 word.
                For kl = 1 To 10
                    If Left(i, 1) = Rec(kl).Number Then
                        If Ct = 1 Then
                            Ss = Trim(Ss) + s0 + Trim(Rec(kl).Name) + "صد"
                        End If
                        If Ct = 2 Then
                            Ss = Trim(Ss) + s0 + Trim(Rec((kl * 10)).Name)
                        End If
                        If Ct = 3 Then
                            Ss = Trim(Ss) + s0 + Trim(Rec(kl).Name)
                        End If
                        Exit For
                    End If
                Next

            End If
        Next
        Translate2 = Ss
    End Function


    Public Function GetFormat3(ByVal Num As String) As String
        ' Val reads only the leading number, so "12a3" formats as 12. "1234567" becomes
        ' "1,234,567", using the current culture's group separator.
        GetFormat3 = Format(Val(Num), "#,##0")
    End Function

    ''' <summary>
    ''' Pads to at least Format digits: ("7", 3) builds the pattern "000" and returns "007". Longer
    ''' values are not cut.
    ''' </summary>
    Function GetFormat(ByVal Num As String, ByVal Format As Integer) As String
        Dim Ff As String = ""

        For i As Integer = 1 To Format
            Ff = Ff & "0"
        Next

        GetFormat = Microsoft.VisualBasic.Format(Val(Num), Ff)

    End Function



    ''' <summary>
    ''' Selects the whole text so the next keystroke replaces it.
    ''' </summary>
    Sub HLight(ByVal Textbox As TextBox)
        With Textbox
            .SelectionStart = 0
            .SelectionLength = Len(.Text)
        End With
    End Sub


    ''' <summary>
    ''' Returns Nothing for an empty input. Otherwise only the first character is upper-cased, so
    ''' "abc" becomes "Abc".
    ''' </summary>
    Public Function UpperFirst(ByVal Str As String) As String
        If Str <> "" Then
            UpperFirst = UCase(Left(Str, 1)) & Right(Str, Len(Str) - 1)
        End If
    End Function

    ''' <summary>
    ''' Keeps, in order, each single character that IsNumeric accepts, so "ab12c3" gives "123". An
    ''' empty input gives "".
    ''' </summary>
    Public Function NumSelect(ByVal Str As String) As String

        NumSelect = ""

        Dim Ct As Integer
        Dim S As String

        For Ct = 1 To Len(Str)
            S = Mid(Str, Ct, 1)
            If IsNumeric(S) Then
                NumSelect = NumSelect & S
            End If
        Next
    End Function

    Public Function NormalSt(ByVal Str As String) As String
        ' Collapses every run of spaces to one. For "a   b" the first double space is at 2, so the
        ' text is kept through that space and the rest is left-trimmed, giving "a b". The search
        ' repeats until no double space remains.
        Dim Pp As Integer = InStr(1, Str, "  ")
        Do Until Pp <= 0
            Dim p As String = LTrim(Mid(Str, Pp + 1))
            Str = Left(Str, Pp) & p
            Pp = InStr(1, Str, "  ")
        Loop

        NormalSt = Str
    End Function


    ''' <summary>
    ''' Checks the month, then the year, then the day; the first failing box gets focus and False is
    ''' returned. The year is two digits, 50 to 99, read as 1350 to 1399.
    ''' </summary>
    Public Function DateValid(ByVal Sal As TextBox, ByVal Mah As TextBox, ByVal Rooz As TextBox) As Boolean
        If Val(Mah.Text) < 1 Or Val(Mah.Text) > 12 Then
            Mah.Focus()
            Return False
        End If
        If Val(Sal.Text) < 50 Or Val(Sal.Text) > 99 Then
            Sal.Focus()
            Return False
        End If
        Dim MonthNumber As Double = Val(Mah.Text)

        ' Months 1 to 6 have 31 days, and months 7 to 11 have 30.
        If MonthNumber >= 1 And MonthNumber <= 6 Then
            If Val(Rooz.Text) < 1 Or Val(Rooz.Text) > 31 Then
                Rooz.Focus()
                Return False
            End If
        ElseIf MonthNumber >= 7 And MonthNumber <= 11 Then
            If Val(Rooz.Text) < 1 Or Val(Rooz.Text) > 30 Then
                Rooz.Focus()
                Return False
            End If
        ElseIf MonthNumber = 12 Then
            ' Month 12 allows 30 days only in a leap year of the Solar Hijri calendar. For 83,
            ' 1383 is one, so day 30 passes.
            If New System.Globalization.PersianCalendar().IsLeapYear(Val(Sal.Text) + 1300) Then
                If Val(Rooz.Text) < 1 Or Val(Rooz.Text) > 30 Then
                    Rooz.Focus()
                    Return False
                End If
            Else
                If Val(Rooz.Text) < 1 Or Val(Rooz.Text) > 29 Then
                    Rooz.Focus()
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Keeps the characters that IsNumeric rejects, the complement of NumSelect. Str.Length
    ''' requires a string that is not Nothing.
    ''' </summary>
    Function ChrSelect(ByVal Str As String) As String
        ChrSelect = ""
        Dim t As Integer
        Dim y As Integer = Str.Length
        Dim s As String
        For t = 1 To y
            s = Mid(Str, t, 1)
            If Not IsNumeric(s) Then
                ChrSelect = ChrSelect & s
            End If
        Next
    End Function

    Public Function Analyse(ByVal St As String) As Num
        Dim s As Num
        s.Number = NumSelect(St)
        ' With no digits, NumSelect returns "" and GetStrNumber yields the zero word.
        s.SNumber = GetStrNumber(NumSelect(St))
        s.Text = St
        Return s
    End Function

    Sub F3TextBox(ByVal TxtBox As TextBox)
        ' An empty box is first set to 0 so that formatting has a value.
        If TxtBox.Text = "" Then
            TxtBox.Text = "0"
            TxtBox.SelectionStart = 0
            TxtBox.SelectionLength = TxtBox.Text.Length - 1
        End If
        ' NumSelect strips the separators from earlier formatting before Val, so repeated calls
        ' give the same result: "12,345" becomes 12345 and is shown again as "12,345". The caret
        ' then moves to the end.
        TxtBox.Text = Format(Val(NumSelect(TxtBox.Text)), "#,##0")
        TxtBox.SelectionStart = Len(TxtBox.Text)
    End Sub


End Class
