' Start for SolvaDor: SolvaDorExample.exe <Function> [args...] calls that helper and prints what it gives.
Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("Usage: SolvaDorExample.exe <Function> [args...]")
            Return 2
        End If
        Dim helper As New SolvaDor.SolvaDor
        ' The parameter count must equal the number of arguments after the function name. With
        ' several same-named methods of that count, the first one GetMethods lists is used.
        Dim method = helper.GetType().GetMethods().FirstOrDefault(Function(m) m.Name = args(0) AndAlso m.GetParameters().Length = args.Length - 1)
        If method Is Nothing Then
            Console.WriteLine("No function " & args(0) & " with " & (args.Length - 1) & " argument(s).")
            Return 1
        End If
        Dim values As New List(Of Object)
        Try
            For Each p In method.GetParameters()
                ' The offset of one skips args(0), which holds the function name.
                Dim text As String = args(p.Position + 1)
                ' A ByRef parameter's type is T&, so its element type T is what the text is
                ' converted to.
                Dim kind As Type = If(p.ParameterType.IsByRef, p.ParameterType.GetElementType(), p.ParameterType)
                ' An XmlDocument parameter takes its text as a path or URL, which XmlDocument.Load
                ' reads.
                If kind Is GetType(Xml.XmlDocument) Then
                    Dim doc As New Xml.XmlDocument
                    doc.Load(text)
                    values.Add(doc)
                ElseIf kind Is GetType(Object) OrElse kind Is GetType(String) Then
                    values.Add(text)
                Else
                    ' CTypeDynamic converts the text, for example "12" to Integer. A failed
                    ' conversion throws into the Catch below.
                    values.Add(CTypeDynamic(text, kind))
                End If
            Next
            Dim argsIn As Object() = values.ToArray()
            Dim result As Object = method.Invoke(helper, argsIn)
            If method.ReturnType IsNot GetType(Void) Then Console.WriteLine(result)
            ' Invoke writes ByRef results back into argsIn, so printing argsIn after the call
            ' shows the output values.
            For Each p In method.GetParameters().Where(Function(q) q.ParameterType.IsByRef)
                Console.WriteLine(p.Name & " = " & CStr(argsIn(p.Position)))
            Next
        Catch ex As Exception
            ' Exceptions thrown inside the invoked method arrive wrapped in
            ' TargetInvocationException, so the inner message is printed when there is one.
            Console.WriteLine(If(ex.InnerException, ex).Message)
            Return 1
        End Try
        Return 0
    End Function
End Module
