' Usage: StringFunctionsExample.exe NUMBER YY MM DD
Module Program
    ''' <summary>
    ''' Analyse gets all four arguments joined by spaces, so its Number holds the digits of every
    ''' argument, not just NUMBER.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim sf As New StringFunction()
        Console.WriteLine("Words:      " & sf.GetStrNumber(args(0)))
        Console.WriteLine("GetFormat3: " & sf.GetFormat3(args(0)))
        Dim n As StringFunction.Num = sf.Analyse(String.Join(" ", args))
        Console.WriteLine("Analyse:    Number=" & n.Number & " SNumber=" & n.SNumber & " Text=" & n.Text)

        Dim box As New TextBox()
        box.Text = args(0)
        sf.F3TextBox(box)
        Console.WriteLine("F3TextBox:  " & box.Text)

        ' DateValid reads year, month and day from three separate boxes, filled here from the last
        ' three arguments.
        Dim sal As New TextBox(), mah As New TextBox(), rooz As New TextBox()
        sal.Text = args(1)
        mah.Text = args(2)
        rooz.Text = args(3)
        Console.WriteLine("DateValid:  " & sf.DateValid(sal, mah, rooz))
    End Sub
End Module
