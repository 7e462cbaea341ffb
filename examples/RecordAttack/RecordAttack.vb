''' <summary>
''' RecordAttack address plugin minutes: records an attack of that address and plugin now, then prints how
''' many attacks the address made in the last minutes.
''' </summary>
Module RecordAttack

    Sub Main(ByVal args() As String)
        If args.Length < 3 Then
            Console.WriteLine("Usage: RecordAttack <address> <plugin> <minutes>")
            Return
        End If

        Dim db As New DataLayer.DBClass
        db.InsertAttack(args(0), CInt(args(1)), Now)
        Console.WriteLine(db.CheckIP(args(0), CInt(args(2))))
    End Sub
End Module
