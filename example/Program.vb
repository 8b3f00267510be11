' Calls one business-layer method on a request file, as a screen does, and prints the answer:
'   dotnet run --project example -- <class> <method> <request.xml> [caption.xml or -] [group id or role]
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: <class> <method> <request.xml> [caption.xml or -] [further arguments]")
            Return 2
        End If
        Dim typ As Type = GetType(WELNONO.DAL_SAMCommon).Assembly.GetTypes().First(Function(t) t.Name = args(0))
        Dim objBL As Object = Activator.CreateInstance(typ)
        objBL.ScrXmlSchema = ""
        If typ.GetProperty("ScrXmlCaption") IsNot Nothing Then objBL.ScrXmlCaption = If(args.Length > 3 AndAlso args(3) <> "-", IO.File.ReadAllText(args(3)), "")
        Dim lstArgs As New List(Of Object) From {Guid.NewGuid().ToString(), IO.File.ReadAllText(args(2))}
        If typ.GetMethod(args(1)).GetParameters().Length = 1 Then lstArgs.RemoveAt(0) ' a method that takes the request alone
        lstArgs.AddRange(args.Skip(4))
        Dim strAnswer() As String = CallByName(objBL, args(1), CallType.Method, lstArgs.ToArray())
        Console.WriteLine(strAnswer(0))
        Console.WriteLine(strAnswer(1))
        Return 0
    End Function

End Module
