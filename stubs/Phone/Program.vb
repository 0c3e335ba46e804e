' The start program: starts the app on the phone stand-in and passes on one command a line from standard input
' ("select LIST N", "type TEXTBOX TEXT", "tap TEXT", "back", "home", "tombstone"); --activated starts it as resumed
' after tombstoning.
Module Program
    Sub Main(args As String())
        Dim phone = PhonePlatform.Phone.Start(GetType(GRE_Words.App).Assembly, args.Contains("--activated"))
        Console.Write(phone.Screen)
        Dim line = Console.ReadLine()
        While line IsNot Nothing AndAlso Not phone.Closed
            Console.Write(phone.Send(line))
            line = Console.ReadLine()
        End While
    End Sub
End Module
