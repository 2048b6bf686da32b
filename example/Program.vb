' Plays the desktop gadget's part: creates the library and calls its methods by name, late bound.
' Each line of standard input is a method's name, then its arguments separated by ';'.
Module Program

    Sub Main()
        Dim house As Object = New MyHouse.MyHouse.KNX_connection
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Dim parts As String() = line.Split(" "c, 2)
            Dim args As Object() = If(parts.Length > 1, parts(1).Split(";"c), New Object() {})
            Try
                Console.WriteLine(CallByName(house, parts(0), CallType.Method, args))
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            line = Console.ReadLine()
        Loop
    End Sub

End Module
